Namespace DxfObject.Implementation

    ''' <summary>
    ''' A DXF drawing placed as a Visio shape, read through the CAD2Shape user cells the shape
    ''' carries. It backs the legacy proxy (Experimental.VisioEngineProxy) of a Dxf layout object.
    ''' </summary>
    Public Class visTABLEDxfObject

        Private ReadOnly _shp As Microsoft.Office.Interop.Visio.Shape

        Public Sub New(shp As Microsoft.Office.Interop.Visio.Shape)
            _shp = shp
        End Sub

        ''' <summary>
        ''' A shape read from a stored layout has no conversion running.
        ''' </summary>
        Public ReadOnly Property IsConversionBusy As Boolean = False

        ''' <summary>
        ''' The number of lines the drawing had, from its lines-count user cell (0 without it).
        ''' </summary>
        Public ReadOnly Property LinesCountViaUserCell As Long
            Get
                Return CLng(Val(ReadCell(Valvato.Vistable.TypeLibrary.UserCellNames.UserCells.Cad2ShapeLinesCount)))
            End Get
        End Property

        ''' <summary>
        ''' The Visio layers the shape lies on.
        ''' </summary>
        Public ReadOnly Property CadLayers As List(Of ILayer)
            Get
                Dim result As New List(Of ILayer)
                For i As Integer = 1 To _shp.LayerCount
                    result.Add(New LayerImplementation(_shp.Layer(i).Name))
                Next
                Return result
            End Get
        End Property

        ''' <summary>
        ''' Width and height (mm) the drawing had when it was placed, from its initial-size user cells.
        ''' </summary>
        Public ReadOnly Property OriginalSizeMmViaUserCell As Cartesian3Dimension
            Get
                Return New Cartesian3Dimension(Val(ReadCell(Valvato.Vistable.TypeLibrary.UserCellNames.UserCells.Cad2ShapeInitialWidth)),
                                               Val(ReadCell(Valvato.Vistable.TypeLibrary.UserCellNames.UserCells.Cad2ShapeInitialHeight)))
            End Get
        End Property

        ''' <summary>
        ''' The shape's width (mm) over the drawing's original width.
        ''' </summary>
        Public Function Scale2D(originalSize As Cartesian3Dimension) As Decimal
            Return CDec(Valvato.Core.Units.InternalToMm(_shp.CellsU("width").ResultIU) / originalSize.Width)
        End Function

        ''' <summary>
        ''' All when the shape holds the drawing's lines (a lines count is stored), Picture otherwise.
        ''' </summary>
        Default Public ReadOnly Property ViewMode(originalSize As Cartesian3Dimension) As Valvato.Vistable.visTABLEtouch.Infrastructure.CadViewModeEnum.CadViewMode
            Get
                If LinesCountViaUserCell > 0 Then Return Valvato.Vistable.visTABLEtouch.Infrastructure.CadViewModeEnum.CadViewMode.All
                Return Valvato.Vistable.visTABLEtouch.Infrastructure.CadViewModeEnum.CadViewMode.Picture
            End Get
        End Property

        Private Function ReadCell(cell As Valvato.Vistable.TypeLibrary.UserCellNames.UserCells) As String
            Return Valvato.Vistable.Touch.UserCell.UserCell.LeseNutzerZelle(_shp, Valvato.Vistable.TypeLibrary.UserCellNames.UserCellName(cell), False, "0")
        End Function

    End Class

End Namespace
