' Wraps a Visio shape and its visTABLEBasicObject view as a read-only engine proxy that answers
' both ILegacyVisioProxy and IEngineProxy queries. Either constructor fills _shp, _vto, the parsed
' GUID and the raw object type code, and every getter then reads live from _vto or the shape.
' Getters cast _vto to capability interfaces such as IDimensionType, I3DProperties or
' IFlowPointProvider as needed. Polygon vertices come from a subshape named "polygon"; they are
' converted to page coordinates and then made relative to the outer shape's pin in rounded
' millimetres. None of the setters or command methods writes anything to the shape, and members
' that exist in both interfaces have a public IEngineProxy version and a private legacy version.
Imports System.Drawing
Imports Microsoft.Office.Interop.Visio
Imports Valvato.Vistable.TypeLibrary
Imports Valvato.Vistable.TypeLibrary.LayoutObjectTypes
Imports Valvato.Vistable.TypeLibrary.Primitives
Imports Valvato.Vistable.Touch.UserCell.UserCell
Namespace Experimental
    Public Class ReadonlyVisioEngineProxy
        Implements ILegacyVisioProxy, IEngineProxy
        ''' <summary>
        ''' The wrapped Visio shape, set directly by the shape constructor or taken from
        ''' vto.GivenObject by the other one; Layer reads its ContainingPage and the polygon helpers
        ''' read its subshapes and pin.
        ''' </summary>
        Protected _shp As Shape
        ''' <summary>
        ''' Object model over the shape that most getters read; casting it to an interface it does
        ''' not implement raises InvalidCastException in that getter, not in the constructor.
        ''' </summary>
        Protected _vto As IVisioVisTABLEBasicObject
        ''' <summary>
        ''' Parsed once from _vto.UID in a constructor and returned unchanged by Guid afterwards.
        ''' </summary>
        Private _Guid As Guid
        ''' <summary>
        ''' Raw object type code from _vto.objectType; VistableType overwrites it with the mapped
        ''' name the first time it is read.
        ''' </summary>
        Private _visTabletype As String
        Private _layoutObject As ILayoutObject = Nothing
        ''' <summary>
        ''' A new dictionary is built on every read, so callers that add or remove entries affect
        ''' neither the shape nor later reads.
        ''' </summary>
        Public ReadOnly Property Attributes As Dictionary(Of String, ILayoutObjectAttribute) Implements ILegacyVisioProxy.Attributes
            Get
                Return GetAttributesFromVisioShape()
            End Get
        End Property

        '''' <inheritdoc />
        Public ReadOnly Property NetworkName As String Implements ILegacyVisioProxy.NetworkName
            Get
                Dim result As String = ""
                ' Any exception while reading the Network user cell through LeseNutzerZelle yields
                ' an empty string instead of propagating.
                Try
                    result = LeseNutzerZelle(_vto.GivenObject, UserCellNames.UserCellName(UserCellNames.UserCells.Network), True, "", False)
                Catch ex As Exception
                    result = ""
                End Try
                Return result
            End Get
        End Property

        Public ReadOnly Property AreaType As String Implements ILegacyVisioProxy.AreaType
            Get
                Return _vto.AreaTypeString
            End Get
        End Property

        Public ReadOnly Property IsCollisionObject As Boolean Implements ILegacyVisioProxy.IsCollisionObject
            Get
                Return _vto.IsCollisionObject
            End Get
        End Property

        Public ReadOnly Property IsFlowObject As Boolean Implements ILegacyVisioProxy.IsFlowObject
            Get
                Return _vto.IsFlowObject
            End Get
        End Property

        Public ReadOnly Property IsLocked As Boolean Implements ILegacyVisioProxy.IsLocked
            Get
                ' IsLocked is answered from the object's latched state.
                Return _vto.IsLatched
            End Get
        End Property

        Public ReadOnly Property FlowPointInRelative As Position Implements ILegacyVisioProxy.FlowPointInRelative
            Get
                ' The cast fails with InvalidCastException when the object has no flow points; the
                ' X and Y doubles are passed as non-null nullable values to Position.
                Dim flowPoint As System.Windows.Point = CType(_vto, IFlowPointProvider).FlowPointIn
                Return New Position(CType(flowPoint.X, Double?), CType(flowPoint.Y, Double?))
            End Get
        End Property

        Public ReadOnly Property FlowPointOutRelative As Position Implements ILegacyVisioProxy.FlowPointOutRelative
            Get
                Dim flowPoint As System.Windows.Point = CType(_vto, IFlowPointProvider).FlowPointOut
                Return New Position(CType(flowPoint.X, Double?), CType(flowPoint.Y, Double?))
            End Get
        End Property

        Public ReadOnly Property Shadow3D As Boolean Implements ILegacyVisioProxy.Shadow3D
            Get
                Return CType(_vto, I3DProperties).ThrowsShadow
            End Get
        End Property

        Public ReadOnly Property Transparent3D As Boolean Implements ILegacyVisioProxy.Transparent3D
            Get
                Return CType(_vto, I3DProperties).IsTransparent3D
            End Get
        End Property

        Public ReadOnly Property Visible3D As Boolean Implements ILegacyVisioProxy.Visible3D
            Get
                Return CType(_vto, I3DProperties).IsVisibleIn3D
            End Get
        End Property

        Public ReadOnly Property PathTo3DFile As String Implements ILegacyVisioProxy.PathTo3DFile
            Get
                Return CType(_vto, I3DProperties).PathTo3DFile
            End Get
        End Property

        ''' <summary>
        ''' Private because the public PosZ belongs to IEngineProxy and throws; this legacy Z
        ''' position can only be reached through an ILegacyVisioProxy reference.
        ''' </summary>
        Private ReadOnly Property LegacyPosZ As Integer Implements ILegacyVisioProxy.PosZ
            Get
                Return CType(_vto, IPositionType).PosZ
            End Get
        End Property

        Private ReadOnly Property LegacyZHeight As Integer Implements ILegacyVisioProxy.zHeight
            Get
                Dim value As Decimal = CType(_vto, IDimensionType).zHeight
                ' Heights below 1 are raised to 1, and others go through CInt, which rounds halves
                ' to even: 0.4 gives 1, 2.5 gives 2 and 3.5 gives 4.
                Return CInt(IIf((value < 1), 1, value))
            End Get
        End Property

        Public ReadOnly Property VerticesRelative As List(Of Position) Implements ILegacyVisioProxy.VerticesRelative
            Get
                ' Recomputed from the shape's polygon subshape on every read, so the list reflects
                ' the current geometry.
                Return GetPolygonPointsRelative(_vto.GivenObject)
            End Get
        End Property

        Public ReadOnly Property ImagePath As String Implements ILegacyVisioProxy.ImagePath
            Get
                Throw New NotImplementedException
            End Get
        End Property

        Public ReadOnly Property Pitch As Double Implements ILegacyVisioProxy.Pitch
            Get
                Throw New NotImplementedException
            End Get
        End Property

        ''' <summary>
        ''' Private for the same reason as LegacyPosZ; the public ShowLabel below returns the same
        ''' caption visibility.
        ''' </summary>
        Private ReadOnly Property LegacyShowLabel As Boolean Implements ILegacyVisioProxy.ShowLabel
            Get
                Return _vto.Caption.Visible
            End Get
        End Property

        Private ReadOnly Property LegacyShowAreaLabel As Boolean Implements ILegacyVisioProxy.ShowAreaLabel
            Get
                Return CType(_vto, IvisTABLEBasicObject).Area.Visible
            End Get
        End Property

        Public ReadOnly Property SafetyOldWidth As Single Implements ILegacyVisioProxy.SafetyOldWidth
            Get
                Return _vto.SafetyOldWidth
            End Get
        End Property

        Public ReadOnly Property SafetyOldHeight As Single Implements ILegacyVisioProxy.SafetyOldHeight
            Get
                Return _vto.SafetyOldHeight
            End Get
        End Property

        ''' <summary>
        ''' Returns number of Polygon Points from Shape.
        ''' </summary>
        ''' <param name="shp"></param>
        ''' <returns></returns>
        Private Function PolygonPointCount(shp As Shape) As Integer
            ' A null shape has no points, which also keeps GetPolygonPointsRelative from
            ' dereferencing it.
            If (shp Is Nothing) Then
                Return 0
            Else
                ' The loop in GetPolygonPointsRelative reads rows 1 to RowCount - 2 of the first
                ' geometry section, so a section with 6 rows yields 4 points. A shape with no
                ' polygon subshape gives 0.
                Dim polygonShape As Shape = GetPolygonShape(shp)
                If (polygonShape Is Nothing) Then
                    Return 0
                End If
                Return polygonShape.RowCount(VisSectionIndices.visSectionFirstComponent) - 2
            End If
        End Function

        ''' <summary>
        ''' Returns the first direct subshape whose lower-cased name is "polygon", so "Polygon" and
        ''' "POLYGON" match too; it returns Nothing when shp is Nothing or no child matches.
        ''' </summary>
        Private Function GetPolygonShape(shp As Shape) As Shape
            Dim shape As Shape = Nothing

            If (shp Is Nothing) Then
                shape = Nothing
            Else
                For Each subShape As Shape In shp.Shapes
                    If subShape.Name.ToLower = "polygon" Then
                        shape = subShape
                        Exit For
                    End If
                Next

            End If

            Return shape
        End Function

        ''' <summary>
        ''' Returns the absolute Polygon Point.
        ''' </summary>
        ''' <param name="shp">Shape containing the polygon.</param>
        ''' <param name="index">Index of polygon Point.</param>
        ''' <returns></returns>
        Private Function GetPolygonPoint(shp As Shape, index As Integer) As PointF
            Dim polygonShape As Shape = GetPolygonShape(shp)

            If (polygonShape IsNot Nothing) Then
                Dim x As New Double
                Dim y As New Double

                ' Cells 0 and 1 of the geometry row hold the vertex X and Y in the subshape's
                ' local coordinates, and XYToPage maps them to page coordinates in internal units,
                ' so the subshape's own placement is already applied.
                polygonShape.XYToPage(polygonShape.Section(VisSectionIndices.visSectionFirstComponent).Row(index).Cell(0).ResultIU, polygonShape.Section(VisSectionIndices.visSectionFirstComponent).Row(index).Cell(1).ResultIU, x, y)

                Return New PointF(x, y)
            End If

            ' Without a polygon subshape the point is (0, 0).
            Return New PointF()
        End Function

        ''' <summary>
        ''' Returns all Points relative to position of Shape.
        ''' </summary>
        ''' <param name="shp"></param>
        ''' <returns></returns>
        Private Function GetPolygonPointsRelative(shp As Shape) As List(Of Position)
            Dim points As New List(Of Position)

            ' Indexes run from 1 to PolygonPointCount, so row 0 and the last row of the section
            ' are never read; for a null shp the count is 0 and the body, which reads shp's cells,
            ' never runs.
            For i As Integer = 1 To PolygonPointCount(shp)
                Dim p As PointF = GetPolygonPoint(shp, i)
                ' Each page point minus the outer shape's PinX and PinY is converted with
                ' InternalToMm and rounded to whole units with Math.Round's half-to-even rule, so
                ' a difference that converts to 25.4 becomes 25 and one that converts to 12.5
                ' becomes 12.
                points.Add(New Position(Math.Round(Valvato.Core.Units.InternalToMm(p.X - shp.Cells("pinx").ResultIU), 0), Math.Round(Valvato.Core.Units.InternalToMm(p.Y - shp.Cells("piny").ResultIU), 0)))
            Next

            Return points
        End Function

        Private Function GetAttributesFromVisioShape() As Dictionary(Of String, ILayoutObjectAttribute)
            ' A null collection and an empty one both give an empty dictionary.
            If (_vto.XMLAttributes Is Nothing) Then
                Return New Dictionary(Of String, ILayoutObjectAttribute)

            ElseIf _vto.XMLAttributes.Count < 1 Then
                Return New Dictionary(Of String, ILayoutObjectAttribute)
            End If

            Dim result As New Dictionary(Of String, ILayoutObjectAttribute)
            For Each att In _vto.XMLAttributes
                ' The attribute whose name equals Utilities.AttributeName is always left out, and
                ' for repeated names only the first attribute is kept.
                If att.Name <> Valvato.Vistable.FloorSpaceFootprint.Calculation.Utilities.AttributeName AndAlso result.ContainsKey(att.Name) = False Then
                    ' Any exception from Add is swallowed, so a bad attribute only loses its own
                    ' entry and the loop goes on.
                    Try
                        result.Add(att.Name, att)
                    Catch ex As Exception
                        'noop
                    End Try

                End If
            Next

            Return result
        End Function

#Region "Constructors"
        ''' <summary>
        ''' Creates new readonly wrapper for given <c>Visio.Shape</c> wrapping given visio object into <c>Valvato.Vistable.TypeLibrary.IEngineProxy</c>.
        ''' </summary>
        ''' <param name="shp">Visio shape to be wrapped.</param>
        Public Sub New(shp As Shape)
            If (shp Is Nothing) Then
                Throw New ArgumentNullException("shp", "Given Visio shape is nothing.")
            End If

            _shp = shp

            Try
                ' Construction failures surface as ArgumentException for "shp", with the original
                ' exception as the inner exception.
                _vto = New visTABLEBasicObject(shp)
            Catch ex As Exception
                Throw New ArgumentException("Unable to create visTABLEBasicObject for given Visio shape. See inner exception: " & ex.Message, "shp", ex)
            End Try

            ' Catch order matters because ArgumentNullException and ArgumentOutOfRangeException
            ' derive from ArgumentException and must be caught before it. Each one is rethrown as
            ' the same type with a fixed message and the original as inner exception; other
            ' failures, such as a FormatException from a malformed UID, reach the final catch.
            Try
                _Guid = System.Guid.Parse(_vto.UID)
            Catch ex As ArgumentNullException
                Throw New ArgumentNullException("Unable to read GUID of given Visio.Shape.", ex)
            Catch ex As ArgumentOutOfRangeException
                Throw New ArgumentOutOfRangeException("Unable to read GUID of given Visio.Shape.", ex)
            Catch ex As ArgumentException
                Throw New ArgumentException("Unable to read GUID of given Visio.Shape.", ex)
            Catch ex As NullReferenceException
                Throw New NullReferenceException("Unable to read GUID of given Visio.Shape.", ex)
            Catch ex As Exception
                Throw New Exception("Unable to read GUID of given Visio.Shape.", ex)
            End Try

            ' Stored as read; VistableType maps it on demand.
            _visTabletype = _vto.objectType
        End Sub

        ''' <summary>
        ''' Creates new readonly wrapper for given <c>IVisioVisTABLEBasicObject</c> wrapping given visTABLE object into <c>Valvato.Vistable.TypeLibrary.IEngineProxy</c>.
        ''' </summary>
        ''' <param name="vto">vistable Basic object to be wrapped.</param>
        Public Sub New(vto As IVisioVisTABLEBasicObject)
            If (vto Is Nothing) Then
                Throw New ArgumentNullException("vto", "Given visTABLEBasicObject is nothing.")
            End If

            _vto = vto

            Try
                ' Same catch order and rethrow rules as in the shape constructor, with messages
                ' naming the visTABLEBasicObject instead.
                _Guid = System.Guid.Parse(_vto.UID)
            Catch ex As ArgumentNullException
                Throw New ArgumentNullException("Unable to read GUID of given visTABLEBasicObject.", ex)
            Catch ex As ArgumentOutOfRangeException
                Throw New ArgumentOutOfRangeException("Unable to read GUID of given visTABLEBasicObject.", ex)
            Catch ex As ArgumentException
                Throw New ArgumentException("Unable to read GUID of given visTABLEBasicObject.", ex)
            Catch ex As NullReferenceException
                Throw New NullReferenceException("Unable to read GUID of given visTABLEBasicObject.", ex)
            Catch ex As Exception
                Throw New Exception("Unable to read GUID of given visTABLEBasicObject.", ex)
            End Try

            _visTabletype = _vto.objectType
            ' Here _shp comes from the wrapped object, so Layer and the polygon getters depend on
            ' GivenObject being a shape.
            _shp = _vto.GivenObject
        End Sub
#End Region


        Public ReadOnly Property Guid As Guid Implements IEngineProxy.Guid
            Get
                Return _Guid
            End Get
        End Property

        Public ReadOnly Property VistableType As String Implements IEngineProxy.VistableType
            Get
                ' Each known upper-case code is replaced by the spelling assigned to it, and the
                ' result is kept in the field. Later reads match no case and return the stored
                ' value unchanged, so "AREA" gives "Flaeche" on every read. Codes not listed are
                ' returned exactly as objectType gave them.
                Select Case _visTabletype
                    Case "AREA"
                        _visTabletype = "Flaeche"
                    Case "IMAGE"
                        _visTabletype = "Image"
                    Case "UNKNOWN"
                        _visTabletype = "Unbekannt"
                    Case "CAMERA"
                        _visTabletype = "Kamera"
                    Case "NODE"
                        _visTabletype = "KNOTEN"
                    Case "CIRCLE"
                        _visTabletype = "Kreis"
                    Case "POLYGON"
                        _visTabletype = "Polygon"
                    Case "MODULEMASTER"
                        _visTabletype = "modulMaster"
                    Case "EXTERNAL"
                        _visTabletype = "External"
                    Case "TEXTFIELD"
                        _visTabletype = "TextField"
                    Case "DXF"
                        _visTabletype = "Dxf"
                    Case "EDGE"
                        _visTabletype = "KANTE"
                End Select

                Return _visTabletype
            End Get
        End Property

        Public Property Color2D As String Implements IEngineProxy.Color2D
            Get
                ' FromWin32 reads the value as 0x00BBGGRR and yields an opaque colour, so the
                ' string always starts with "#FF" followed by red, green and blue; a value of 255
                ' gives "#FFFF0000". The setter discards its value.
                Dim dcolor As Drawing.Color = ColorTranslator.FromWin32(_vto.Color.LongValue)
                Return String.Format("#{0:X2}{1:X2}{2:X2}{3:X2}", dcolor.A, dcolor.R, dcolor.G, dcolor.B)
            End Get
            Set(value As String)

            End Set
        End Property

        Public Property Layer As ILayer Implements IEngineProxy.Layer
            Get
                ' A new layer object is built on each read from the layer name and the shape's
                ' containing page, while assigning a layer throws NotSupportedException.
                Return New LayerForVisTableBasicObject(_vto.LayerName, _shp.ContainingPage, Nothing, Nothing)
            End Get
            Set(value As ILayer)
                Throw New NotSupportedException
            End Set
        End Property

        Public Property PosX As Integer Implements IEngineProxy.PosX
            Get
                ' The pin value goes through CInt, so a fractional pin is rounded rather than
                ' truncated; the setter, like PosY's, discards its value.
                Return CInt(_vto.Position.PinX)
            End Get
            Set(value As Integer)

            End Set
        End Property

        Public Property PosY As Integer Implements IEngineProxy.PosY
            Get
                Return CInt(_vto.Position.PinY)
            End Get
            Set(value As Integer)

            End Set
        End Property

        Public Property PosZ As Integer Implements IEngineProxy.PosZ
            Get
                ' Both directions throw here; the Z position is available only through
                ' ILegacyVisioProxy.PosZ.
                Throw New NotSupportedException
            End Get
            Set(value As Integer)
                Throw New NotSupportedException
            End Set
        End Property

        Public Property Angle As Double Implements IEngineProxy.Angle
            Get
                ' Rounded to two decimals, so 30.456 becomes 30.46; the setter discards its value.
                Return Math.Round(CType(_vto, IDimensionType).Angle, 2)
            End Get
            Set(value As Double)

            End Set
        End Property

        Public Property Width As Integer Implements IEngineProxy.Width
            Get
                ' Width and Length pass the IDimensionType values through unchanged, and their
                ' setters discard what is assigned.
                Return CType(_vto, IDimensionType).Width
            End Get
            Set(value As Integer)

            End Set
        End Property

        Public Property Length As Integer Implements IEngineProxy.Length
            Get
                Return CType(_vto, IDimensionType).Length
            End Get
            Set(value As Integer)

            End Set
        End Property

        Public Property zHeight As Integer Implements IEngineProxy.zHeight
            Get
                ' Reading throws, but writing is silently ignored rather than throwing.
                Throw New NotSupportedException("Use ILegacyVisioProxy.zHeight to retrieve legacy zHeight from Visio user cell.")
            End Get
            Set(value As Integer)

            End Set
        End Property

        Public ReadOnly Property Area As Decimal Implements IEngineProxy.Area
            Get
                ' Read-only, taken as is from IDimensionType with no rounding.
                Return CType(_vto, IDimensionType).Area
            End Get
        End Property

        Public Property IsAreaLocked As Boolean Implements IEngineProxy.IsAreaLocked
            Get
                Throw New NotSupportedException
            End Get
            Set(value As Boolean)

            End Set
        End Property

        Public ReadOnly Property IsFlowMember As Boolean Implements IEngineProxy.IsFlowMember
            Get
                Throw New NotSupportedException
            End Get
        End Property

        '''' <inheritdoc />
        Public Property Name As String Implements IEngineProxy.Name
            Get
                ' Any exception from the wrapped object's Name yields an empty string.
                Try
                    Return _vto.Name
                Catch ex As Exception
                End Try
                Return ""
            End Get
            Set(value As String)

            End Set
        End Property

        '''' <inheritdoc />
        Public Property FontSize As Decimal Implements IEngineProxy.FontSize
            Get
                ' Needs the generic IvisTABLEBasicObject(Of Shape) interface, and the cast fails
                ' if _vto does not implement it.
                Return CType(_vto, IvisTABLEBasicObject(Of Shape)).TextField.FontSize
            End Get
            Set(value As Decimal)

            End Set
        End Property

        Public Property ShowAreaLabel As Boolean Implements IEngineProxy.ShowAreaLabel
            Get
                ' Returns the same area-label visibility as LegacyShowAreaLabel; the setter
                ' discards its value.
                Return CType(_vto, IvisTABLEBasicObject).Area.Visible
            End Get
            Set(value As Boolean)

            End Set
        End Property

        Public Property ShowLabel As Boolean Implements IEngineProxy.ShowLabel
            Get
                Return _vto.Caption.Visible
            End Get
            Set(value As Boolean)

            End Set
        End Property

        Public Property Text As String Implements IEngineProxy.Text
            Get
                ' Text is read straight from the wrapped object, and assigning it has no effect.
                Return _vto.Text
            End Get
            Set(value As String)

            End Set
        End Property

        Public WriteOnly Property LayoutObject As ILayoutObject Implements IEngineProxy.LayoutObject
            Set(value As ILayoutObject)
                _layoutObject = value
            End Set
        End Property

        ''' <inheritdoc />
        Public WriteOnly Property Transparent As Boolean Implements IEngineProxy.Transparent
            Set(value As Boolean)
                ' Transparent, Shadow and Visible throw NotImplementedException when assigned,
                ' unlike the property setters above that silently discard values.
                Throw New NotImplementedException
            End Set
        End Property

        ''' <inheritdoc />
        Public WriteOnly Property Shadow As Boolean Implements IEngineProxy.Shadow
            Set(value As Boolean)
                Throw New NotImplementedException
            End Set
        End Property

        ''' <inheritdoc />
        Public WriteOnly Property Visible As Boolean Implements IEngineProxy.Visible
            Set(value As Boolean)
                Throw New NotImplementedException
            End Set
        End Property

        Public Property Notify3D As Boolean Implements IEngineProxy.Notify3D
            Get
                Throw New NotImplementedException
            End Get
            Set(value As Boolean)
                Throw New NotImplementedException
            End Set
        End Property

        ''' <summary>
        ''' These notification and command methods have empty bodies, so calling them changes
        ''' neither the shape nor this wrapper.
        ''' </summary>
        Public Sub AreaTypeChanged() Implements IEngineProxy.AreaTypeChanged

        End Sub

        Public Sub Delete() Implements IEngineProxy.Delete

        End Sub

        Public Sub AttributesChanged() Implements IEngineProxy.AttributesChanged

        End Sub

        Public Sub Lock() Implements IEngineProxy.Lock

        End Sub

        Public Sub Unlock() Implements IEngineProxy.Unlock

        End Sub

    End Class
End Namespace
