''' <summary>
''' Answers area questions about one Visio shape. It reports whether the shape's area text is shown,
''' with the answer cached per shape, and computes the shape's surface area according to its type.
''' </summary>
Public Class visTableObjectArea
    Implements IvisTableObjectArea

    Private _shp As Microsoft.Office.Interop.Visio.Shape

    Friend Sub New(shp As Microsoft.Office.Interop.Visio.Shape)
        _shp = shp
    End Sub

    Private ReadOnly Property Visible As Boolean Implements IvisTableObjectArea.Visible
        Get
            Dim result As Boolean
            ' The cache key is the literal AreaTextVisible plus the shape's unique id. On a miss,
            ' the flag is read from the shape's properties and stored, so later reads skip that
            ' lookup.
            If Valvato.Vistable.Touch.UserCell.UserCell.ReadVbopCacheItem("AreaTextVisible", Valvato.Vistable.Touch.UserCell.UserCell.UniqueId(_shp), result) Then
                Return result
            Else
                result = New Valvato.Vistable.BasicObjectProperties.VistableBasicObjectProperties(_shp).AreaTxtVisible
                Valvato.Vistable.Touch.UserCell.UserCell.UpdateVbopCacheItem("AreaTextVisible", Valvato.Vistable.Touch.UserCell.UserCell.UniqueId(_shp), result)
                Return result
            End If
        End Get
    End Property

    Private ReadOnly Property Size As Single Implements IvisTableObjectArea.Size
        Get
            If _shp Is Nothing Then
                Return 0
            End If
            ' Circles use the ellipse formula PI * (width/2) * (height/2). Polygons use the area
            ' of the first child shape named polygon in any letter case, or 0 if there is none.
            ' Every other type uses width times height; for example, a 2 by 2 circle gives PI * 1
            ' * 1 before scaling.
            Select Case VisTableObjectServiceProvider.visTableObjectType(_shp)
                Case VistableObjectTypes.CIRCLE
                    ' The length factor InchToMm(1) * InternalScale / 1000 is squared because it
                    ' scales both dimensions, and the result is rounded to one decimal.
                    Return CSng(Math.Round(Math.PI * Valvato.Vistable.Visio.Shape.Width(_shp) / 2 * Valvato.Vistable.Visio.Shape.Height(_shp) / 2 * Math.Pow(Valvato.Core.Units.InchToMm(1) * Valvato.Core.Units.InternalScale / 1000, 2), 1))
                Case VistableObjectTypes.POLYGON
                    If _shp.Shapes.Count = 0 Then
                        Return 0
                    End If
                    For Each subShape As Microsoft.Office.Interop.Visio.Shape In _shp.Shapes
                        If subShape.Name.ToLower() = "polygon" Then
                            Return CSng(Math.Round(subShape.AreaIU(False) * Math.Pow(Valvato.Core.Units.InchToMm(1) * Valvato.Core.Units.InternalScale / 1000, 2), 1))
                        End If
                    Next
                    Return 0
            End Select
            Return CSng(Math.Round(Valvato.Vistable.Visio.Shape.Width(_shp) * Valvato.Vistable.Visio.Shape.Height(_shp) * Math.Pow(Valvato.Core.Units.InchToMm(1) * Valvato.Core.Units.InternalScale / 1000, 2), 1))
        End Get
    End Property
End Class
