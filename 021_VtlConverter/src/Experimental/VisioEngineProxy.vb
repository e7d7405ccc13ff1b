' Exposes one Visio shape through three proxy interfaces (IDxfObjectProxy, ILegacyVisioProxy,
' IEngineProxy) as a largely read-only view. Nearly every getter reads live from the wrapper in
' _vto, and the DXF getters read from _vdo. Each constructor must first build or accept _vto,
' because the Guid and the type string are read from it or stored beside it. Only the shape
' constructor creates _vdo, and only when the object type is exactly "Dxf". Most setters are
' empty, so assigned values are discarded, and several members always throw NotSupportedException.
Imports System.Collections.ObjectModel
Imports Valvato.Vistable.Touch.BasicObject
Imports Valvato.Vistable.TypeLibrary
Imports Valvato.Vistable.visTABLEtouch.Infrastructure

Namespace Experimental
    ''' <summary>
    ''' Apart from the Guid and the type string captured at construction, nothing is cached: each
    ''' property read goes back to _vto or _vdo, so values follow the current state of the Visio
    ''' shape.
    ''' </summary>
    Public Class VisioEngineProxy
        Implements IDxfObjectProxy, ILegacyVisioProxy, IEngineProxy

        '''<summary>
        ''' Backing real DxfObject
        ''' </summary>
        ''' <remarks></remarks>
        Protected _vdo As VtlConverter.DxfObject.Implementation.visTABLEDxfObject

        ''' <summary>
        ''' Set by every constructor. In the constructor that takes a wrapper it comes from
        ''' vto.GivenObject; in the shape constructor it is also passed on to build _vdo.
        ''' </summary>
        Protected _shp As Microsoft.Office.Interop.Visio.Shape

        ''' <summary>
        ''' Source of almost every property value; every constructor either assigns it or throws, so
        ''' it is never Nothing after construction.
        ''' </summary>
        Protected _vto As IVisioVisTABLEBasicObject

        ''' <summary>
        ''' Reads _vdo, which only the shape constructor assigns, and only for type "Dxf"; on every
        ''' other path it stays Nothing, so this and the other DXF getters need an instance built
        ''' from a DXF shape.
        ''' </summary>
        Public ReadOnly Property IsConversionBusy As Boolean Implements IDxfObjectProxy.IsConversionBusy
            Get
                Return _vdo.IsConversionBusy
            End Get
        End Property

        Public ReadOnly Property NumberOfElementsViaUserCell As Long _
            Implements IDxfObjectProxy.NumberOfElementsViaUserCell
            Get
                Return _vdo.LinesCountViaUserCell
            End Get
        End Property

        Public ReadOnly Property CadLayerItems As ObservableCollection(Of ILayer) _
            Implements IDxfObjectProxy.CadLayerItems
            Get
                ' The ObservableCollection constructor copies the layers into a new collection on
                ' each call, so adding or removing items in the result does not change
                ' _vdo.CadLayers.
                Return New ObservableCollection(Of ILayer)(_vdo.CadLayers)
            End Get
        End Property

        '''<inheritdoc/>
        Public ReadOnly Property OriginalSizeViaUserCell As Cartesian3Dimension _
            Implements IDxfObjectProxy.OriginalSizeViaUserCell
            Get
                Return _vdo.OriginalSizeMmViaUserCell
            End Get
        End Property

        '''<inheritdoc/>
        Public Property Scale(OriginalSize As Cartesian3Dimension) As Decimal Implements IDxfObjectProxy.Scale
            Get
                ' The scale is computed by _vdo for the size the caller passes in; the setter is
                ' empty, so assigned scales are dropped.
                Return _vdo.Scale2D(OriginalSize)
            End Get
            Set(value As Decimal)

            End Set
        End Property

        '''<inheritdoc/>
        Public Property FineRendering(OriginalSize As Cartesian3Dimension) As Boolean _
            Implements IDxfObjectProxy.FineRendering
            Get
                ' True only when _vdo's default property, indexed by the given size, reports
                ' CadViewMode.All; any other view mode gives False.
                Return _vdo(OriginalSize) = CadViewModeEnum.CadViewMode.All
            End Get
            Set(value As Boolean)

            End Set
        End Property

        '''<inheritdoc/>
        Public ReadOnly Property Attributes As Dictionary(Of String, Primitives.ILayoutObjectAttribute) _
            Implements ILegacyVisioProxy.Attributes
            Get
                Return GetAttributesFromVisioShape()
            End Get
        End Property

        '''<inheritdoc/>
        Public ReadOnly Property NetworkName As String Implements ILegacyVisioProxy.NetworkName
            Get
                Try
                    ' Any exception while reading the user cell is swallowed and returns an empty
                    ' string, so callers cannot tell a missing cell from a read failure.
                    Return Valvato.Vistable.Touch.UserCell.UserCell.LeseNutzerZelle(_vto.GivenObject,
                           UserCellNames.UserCellName(UserCellNames.UserCells.AusschnittName), True, "")
                Catch ex As Exception
                    Return ""
                End Try
            End Get
        End Property

        Public ReadOnly Property AreaType As String _
            Implements ILegacyVisioProxy.AreaType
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
                ' IsLocked is mapped onto the wrapper's IsLatched flag.
                Return _vto.IsLatched
            End Get
        End Property

        '''<inheritdoc/>
        Public ReadOnly Property FlowPointInRelative As Position Implements ILegacyVisioProxy.FlowPointInRelative
            Get
                ' The WPF point's X and Y are copied unchanged into a Position, with no unit or
                ' origin conversion.
                Dim innerPoint As Windows.Point = _vto.FlowPointIn
                Return New Position(innerPoint.X, innerPoint.Y)
            End Get
        End Property

        '''<inheritdoc/>
        Public ReadOnly Property FlowPointOutRelative As Position Implements ILegacyVisioProxy.FlowPointOutRelative
            Get
                Dim innerPoint As Windows.Point = _vto.FlowPointOut
                Return New Position(innerPoint.X, innerPoint.Y)
            End Get
        End Property

        '''<inheritdoc/>
        Public ReadOnly Property Shadow3D As Boolean Implements ILegacyVisioProxy.Shadow3D
            Get
                Return _vto.ThrowsShadow
            End Get
        End Property

        '''<inheritdoc/>
        Public ReadOnly Property Transparent3D As Boolean Implements ILegacyVisioProxy.Transparent3D
            Get
                Return _vto.IsTransparent3D
            End Get
        End Property

        '''<inheritdoc/>
        Public ReadOnly Property Visible3D As Boolean Implements ILegacyVisioProxy.Visible3D
            Get
                Return _vto.IsVisibleIn3D
            End Get
        End Property

        '''<inheritdoc/>
        Public ReadOnly Property PathTo3DFile As String _
            Implements ILegacyVisioProxy.PathTo3DFile
            Get
                Return _vto.PathTo3DFile
            End Get
        End Property

        '''<inheritdoc/>
        Private ReadOnly Property ILegacyVisioProxy_PosZ As Integer Implements ILegacyVisioProxy.PosZ
            Get
                Return _vto.PosZ
            End Get
        End Property

        '''<inheritdoc/>
        Private ReadOnly Property ILegacyVisioProxy_zHeight As Integer Implements ILegacyVisioProxy.zHeight
            Get
                Dim retValue As Decimal = _vto.zHeight
                ' Clamps the height to at least 1: a stored 0 or 0.5 becomes 1, while 250 stays
                ' 250. The Object returned by IIf is then implicitly converted to Integer on
                ' return.
                Return IIf(retValue < 1, 1, retValue)
            End Get
        End Property

        '''<inheritdoc/>
        Public ReadOnly Property VerticesRelative As List(Of Position) Implements ILegacyVisioProxy.VerticesRelative
            Get
                ' GetPolygonPointsRelative always throws, so reading this property always raises
                ' NotSupportedException.
                Return GetPolygonPointsRelative(_vto.GivenObject)
            End Get
        End Property

        Private Function GetPolygonPointsRelative(shp As Microsoft.Office.Interop.Visio.Shape) As List(Of Position)

            ' As is: Polygons are not rendered.
            ' Since polygon rendering is completely disabled (see note in visTABLEDxfObject.GenerateFromDxf and
            ' compareable constructor overloads) we just throw a not supported exception here.
            Throw New NotSupportedException()
        End Function

        '''<inheritdoc/>
        Public ReadOnly Property ImagePath As String Implements ILegacyVisioProxy.ImagePath
            Get
                ' The system temp directory path is handed to the wrapper's ImagePath.
                Return _vto.ImagePath(IO.Path.GetTempPath())
            End Get
        End Property

    #Region "ILegacyVisioProxy only"
        ''' <summary>
        ''' Always throws NotSupportedException; Pitch is reachable only through the
        ''' ILegacyVisioProxy interface.
        ''' </summary>
        Private ReadOnly Property Pitch As Double Implements ILegacyVisioProxy.Pitch
            Get
                Throw New NotSupportedException()
            End Get
        End Property
    #End Region

        ''' <summary>
        ''' Reads the caption's current visibility from the shape; the IEngineProxy ShowLabel
        ''' further down returns a private field instead.
        ''' </summary>
        Private ReadOnly Property ILegacyVisioProxy_ShowLabel As Boolean Implements ILegacyVisioProxy.ShowLabel
            Get
                Return _vto.Caption.Visible
            End Get
        End Property

        ''' <summary>
        ''' Reads the area label's current visibility from the shape; the IEngineProxy ShowAreaLabel
        ''' returns a private field instead.
        ''' </summary>
        Private ReadOnly Property ILegacyVisioProxy_ShowAreaLabel As Boolean Implements ILegacyVisioProxy.ShowAreaLabel
            Get
                Return _vto.Area.Visible
            End Get
        End Property

        '''<inheritdoc/>
        Public ReadOnly Property SafetyOldWidth As Single Implements ILegacyVisioProxy.SafetyOldWidth
            Get
                Return _vto.SafetyOldWidth
            End Get
        End Property

        '''<inheritdoc/>
        Public ReadOnly Property SafetyOldHeight As Single Implements ILegacyVisioProxy.SafetyOldHeight
            Get
                Return _vto.SafetyOldHeight
            End Get
        End Property

        '''<inheritdoc/>
        Private Function GetAttributesFromVisioShape() As Dictionary(Of String, Primitives.ILayoutObjectAttribute)
            ' A missing attribute list gives an empty dictionary rather than Nothing, so callers
            ' can enumerate the result without a null check.
            If _vto.XMLAttributes Is Nothing Then Return New Dictionary(Of String, Primitives.ILayoutObjectAttribute)
            If _vto.XMLAttributes.Count < 1 Then Return New Dictionary(Of String, Primitives.ILayoutObjectAttribute)

            ' Übertragung der XMLAttribute auf das Layoutobject
            Dim attributesDict As New Dictionary(Of String, Primitives.ILayoutObjectAttribute)
            For Each xmlAttribute In _vto.XMLAttributes
                ' The area-type attribute is left out of the returned dictionary.
                If xmlAttribute.Name = "Valvato.Vistable.FloorSpaceFootprint.AreaType" Then Continue For

                ' The first attribute with a given name wins, and later duplicates are ignored.
                ' Any exception from Add, such as a Nothing name, is swallowed, so that attribute
                ' is silently dropped.
                If Not attributesDict.ContainsKey(xmlAttribute.Name) Then
                    Try : attributesDict.Add(xmlAttribute.Name, xmlAttribute) : Catch : End Try
                End If
            Next

            Return attributesDict
        End Function

    #Region "IDxfObjectProxy"

        ''' <summary>
        ''' Order matters: the wrapper is built first because the Guid and the object type are read
        ''' from it. Only an exact, case-sensitive "Dxf" creates _vdo. Both camera spellings throw,
        ''' and every other type leaves _vdo Nothing.
        ''' </summary>
        Sub New(shp As Microsoft.Office.Interop.Visio.Shape)

            ' A Nothing shape is rejected before anything is built, so _shp is never Nothing on
            ' this path.
            If shp Is Nothing Then Throw New ArgumentNullException(NameOf(shp),
                "Given Visio shape is nothing.")

            _shp = shp

            Try
                ' Any failure building the wrapper is rethrown as an ArgumentException that names
                ' the shape parameter and keeps the original exception as inner exception.
                _vto = New visTABLEBasicObject(shp)
            Catch ex As Exception
                Throw New ArgumentException(
                    "Unable to create visTABLEBasicObject for given Visio shape. See inner exception: " & ex.Message,
                    NameOf(shp), ex)
            End Try

            Try
                ' Each exception type is rethrown as the same type with added context. The derived
                ' ArgumentNullException and ArgumentOutOfRangeException must be caught before
                ' ArgumentException, or that clause would take them. A malformed UID raises
                ' FormatException, which reaches only the final catch.
                _Guid = Guid.Parse(_vto.UID)
            Catch exArg As ArgumentNullException
                Throw New ArgumentNullException("Unable to read GUID of given Visio.Shape.", exArg)
            Catch exRange As ArgumentOutOfRangeException
                Throw New ArgumentOutOfRangeException("Unable to read GUID of given Visio.Shape.", exRange)
            Catch exFormat As ArgumentException
                Throw New ArgumentException("Unable to read GUID of given Visio.Shape.", exFormat)
            Catch exNef As NullReferenceException
                Throw New NullReferenceException("Unable to read GUID of given Visio.Shape.", exNef)
            Catch ex As Exception
                Throw New Exception("Unable to read GUID of given Visio.Shape.", ex)
            End Try

            _visTableType = _vto.ObjectType

            Select Case _visTableType
                ' Matched case-sensitively here, so "DXF" or "dxf" skip the _vdo creation, unlike
                ' the other constructors, which compare uppercased values.
                Case "Dxf"
                    _vdo = New VtlConverter.DxfObject.Implementation.visTABLEDxfObject(_shp)

                Case "Kamera", "CAMERA"
                    Throw New NotSupportedException()

            End Select
        End Sub

        ''' <summary>
        ''' Takes an existing wrapper and never creates _vdo. The Guid is parsed with the same
        ''' per-exception rethrowing as the shape constructor.
        ''' </summary>
        Sub New(vto As IVisioVisTABLEBasicObject)
            If vto Is Nothing Then Throw New ArgumentNullException(NameOf(vto),
                "Given visTABLEBasicObject is nothing.")

            _vto = vto

            Try
                _Guid = Guid.Parse(_vto.UID)
            Catch exArg As ArgumentNullException
                Throw New ArgumentNullException("Unable to read GUID of given visTABLEBasicObject.", exArg)
            Catch exRange As ArgumentOutOfRangeException
                Throw New ArgumentOutOfRangeException("Unable to read GUID of given visTABLEBasicObject.", exRange)
            Catch exFormat As ArgumentException
                Throw New ArgumentException("Unable to read GUID of given visTABLEBasicObject.", exFormat)
            Catch exNef As NullReferenceException
                Throw New NullReferenceException("Unable to read GUID of given visTABLEBasicObject.", exNef)
            Catch ex As Exception
                Throw New Exception("Unable to read GUID of given visTABLEBasicObject.", ex)
            End Try

            _visTableType = _vto.ObjectType
            ' The shape is taken from the wrapper, so _shp is whatever GivenObject returns.
            _shp = _vto.GivenObject

            ' After uppercasing, DXF types and the camera spellings "KAMERA" and "CAMERA" throw
            ' NotSupportedException; all other types are accepted.
            Select Case _visTableType.ToUpper
                Case "Dxf".ToUpper
                    Throw New NotSupportedException()

                Case "Kamera", "CAMERA", "Kamera".ToUpper
                    Throw New NotSupportedException()

            End Select
        End Sub

        '''<inheritdoc/>
        Sub New(id As Guid, type As String, shape As Microsoft.Office.Interop.Visio.Shape)

            ' The wrapper is still built from the shape, so an unusable shape throws here before
            ' the given id and type are stored.
            Try
                _vto = New visTABLEBasicObject(shape)
            Catch ex As Exception
                Throw New ArgumentException(
                    "Unable to create visTABLEBasicObject for given Visio shape. See inner exception: " & ex.Message,
                    "shp", ex)
            End Try

            _Guid = id
            _visTableType = type
            _shp = shape

            ' The type must not be Nothing, or ToUpper throws. Uppercased DXF and KAMERA throw
            ' NotSupportedException; every other value, including CAMERA, is accepted.
            Select Case _visTableType.ToUpper
                Case "Dxf".ToUpper
                    Throw New NotSupportedException()

                Case "Kamera".ToUpper
                    Throw New NotSupportedException()

            End Select
        End Sub

        '''<inheritdoc/>
        Sub New(lo As LayoutObjectTypes.ILayoutObject, shape As Microsoft.Office.Interop.Visio.Shape)
            ' The Guid and the type come from the layout object, not from the shape, so they can
            ' differ from the shape's own UID and ObjectType.
            Try
                _vto = New visTABLEBasicObject(shape)
            Catch ex As Exception
                Throw New ArgumentException(
                    "Unable to create visTABLEBasicObject for given Visio shape. See inner exception: " & ex.Message,
                    "shp", ex)
            End Try

            _Guid = lo.Guid
            _visTableType = lo.VistableType
            _shp = shape

            Select Case _visTableType.ToUpper
                Case "Dxf".ToUpper
                    Throw New NotSupportedException()

                Case "Kamera".ToUpper
                    Throw New NotSupportedException()

            End Select
        End Sub


        ''' <summary>
        ''' Assigned once in each constructor and not changed afterwards.
        ''' </summary>
        Private _Guid As Guid
        Public ReadOnly Property Guid As Guid Implements IEngineProxy.Guid
            Get
                Return _Guid
            End Get
        End Property

        Private _visTableType As String
        Public ReadOnly Property VistableType As String _
            Implements IEngineProxy.VistableType
            Get
                ' Maps uppercase English type names to the stored spelling and writes the result
                ' back into the field. For example, "area" becomes "Flaeche". Mapped values such
                ' as "KNOTEN" or "Dxf" either match no case or map to themselves, so repeated
                ' reads give the same result. Values that match no case are returned as they are.
                Select Case _visTableType.ToUpper
                    Case "AREA"
                        _visTableType = "Flaeche"
                    Case "IMAGE"
                        _visTableType = "Image"
                    Case "UNKNOWN"
                        _visTableType = "Unbekannt"
                    Case "CAMERA"
                        _visTableType = "Kamera"
                    Case "NODE"
                        _visTableType = "KNOTEN"
                    Case "CIRCLE"
                        _visTableType = "Kreis"
                    Case "POLYGON"
                        _visTableType = "Polygon"
                    Case "MODULEMASTER"
                        _visTableType = "modulMaster"
                    Case "EXTERNAL"
                        _visTableType = "External"
                    Case "TEXTFIELD"
                        _visTableType = "TextField"
                    Case "DXF"
                        _visTableType = "Dxf"
                    Case "EDGE"
                        _visTableType = "KANTE"
                End Select
                Return _visTableType
            End Get
        End Property

        Public Property Color2D As String Implements IEngineProxy.Color2D
            Get
                ' The shape's colour value is converted to an ARGB hex string by Win32ToHex; the
                ' setter is empty.
                Return Win32ToHex(_vto.Color.LongValue)
            End Get
            Set(value As String)

            End Set
        End Property


    #End Region

        '''<inheritdoc />
        Public Function Win32ToHex(color As Long) As String Implements IDxfObjectProxy.Win32ToHex
            Try
                ' FromWin32 reads the value as a Win32 COLORREF (0x00BBGGRR) and always sets alpha
                ' to 255. For example, 255 yields pure red, formatted as "#FFFF0000".
                Dim hue As System.Drawing.Color = System.Drawing.ColorTranslator.FromWin32(color)
                Return String.Format("#{0:X2}{1:X2}{2:X2}{3:X2}", hue.A, hue.R,
                    hue.G, hue.B)
            Catch ex As Exception
                ' Any conversion failure, such as a value too large for the Integer parameter of
                ' FromWin32, falls back to opaque white.
                Return "#FFFFFFFF"
            End Try
        End Function

        Public Property Layer As ILayer Implements IEngineProxy.Layer
            Get
                ' Returns Nothing when the shape has no layer or no layer name; otherwise a new
                ' LayerImplementation is built from the name on every read.
                If _vto.LayerCount < 1 Then Return Nothing
                If _vto.LayerName Is Nothing Then Return Nothing

                Return New LayerImplementation(_vto.LayerName)
            End Get
            Set(value As ILayer)

            End Set
        End Property

        Public Property PosX As Integer Implements IDxfObjectProxy.PosX, IEngineProxy.PosX
            Get
                Try
                    ' The pin position is converted to Integer. A value beyond the Integer range
                    ' raises OverflowException, which is rethrown with context about this proxy.
                    Return CType(_vto.Position.PinX, Integer)
                Catch exOflow As OverflowException
                    Throw New OverflowException(
                        "Error resolving IvisTABLEBasicObject.Position.PinX for current VisioEngineProxy. " &
                        "Maybe this VisioEngineProxy is far out of bounds.", exOflow)
                Catch ex As Exception
                    ' Every other exception is rethrown to the caller.
                    Throw ex
                End Try
            End Get
            Set(value As Integer)
            End Set
        End Property

        Public Property PosY As Integer Implements IDxfObjectProxy.PosY, IEngineProxy.PosY
            Get
                Try
                    Return CType(_vto.Position.PinY, Integer)
                Catch exOflow As OverflowException
                    Throw New OverflowException(
                        "Error resolving IvisTABLEBasicObject.Position.PinY for current VisioEngineProxy. " &
                        "Maybe this VisioEngineProxy is far out of bounds.", exOflow)
                Catch ex As Exception
                    Throw ex
                End Try
            End Get
            Set(value As Integer)
            End Set
        End Property

        Public Property PosZ As Integer Implements IDxfObjectProxy.PosZ, IEngineProxy.PosZ
            Get
                Throw New NotSupportedException()
            End Get
            Set(value As Integer)
            End Set
        End Property

        Public Property Angle As Double Implements IDxfObjectProxy.Angle, IEngineProxy.Angle
            Get
                ' The wrapper must also implement IDimensionType, or the cast throws
                ' InvalidCastException. The angle is rounded to two decimals, so 45.678 becomes
                ' 45.68.
                Return Math.Round(CType(_vto, Primitives.IDimensionType).Angle, 2) ' DimensionType.Angle
            End Get
            Set(value As Double)
            End Set
        End Property

        Public Property Width As Integer Implements IDxfObjectProxy.Width, IEngineProxy.Width
            Get
                Return _vto.Width ' DimensionType.Width
            End Get
            Set(value As Integer)
            End Set
        End Property

        Public Property Length As Integer Implements IDxfObjectProxy.Length, IEngineProxy.Length
            Get
                Return _vto.Length ' DimensionType.Length
            End Get
            Set(value As Integer)
            End Set
        End Property

        Public Property zHeight As Integer Implements IDxfObjectProxy.zHeight, IEngineProxy.zHeight
            Get
                ' As is: legacy propery for usercell zHeight available via ILegacyVisioProxy interface
                Throw New NotSupportedException("Use ILegacyVisioProxy.zHeight to retrieve legacy zHeight from Visio user cell.")
            End Get
            Set(value As Integer)

            End Set
        End Property

        Public ReadOnly Property Area As Decimal Implements IDxfObjectProxy.Area, IEngineProxy.Area
            Get
                ' Relies on the same IDimensionType cast as Angle.
                Return CType(_vto, Primitives.IDimensionType).Area ' DimensionType.Area
            End Get
        End Property

        Public Property IsAreaLocked As Boolean Implements IDxfObjectProxy.IsAreaLocked, IEngineProxy.IsAreaLocked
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

        Public Property Name As String Implements IEngineProxy.Name
            Get
                Try
                    ' Any exception while reading the name is swallowed, and the getter falls
                    ' through to return an empty string.
                    Return _vto.Name
                Catch
                End Try

                Return ""
            End Get
            Set(value As String)

            End Set
        End Property

        Public Property FontSize As Decimal Implements IEngineProxy.FontSize
            Get
                ' Reads the font size of the shape's text field and converts it to Decimal.
                Return CType(_vto.TextField.FontSize, Decimal)
            End Get
            Set(value As Decimal)

            End Set
        End Property

        Private _showAreaLabel As Boolean

        Public Property ShowAreaLabel As Boolean Implements IEngineProxy.ShowAreaLabel
            Get
                Return _showAreaLabel
            End Get
            Set(value As Boolean)

            End Set
        End Property

        Private _showLabel As Boolean
        Public Property ShowLabel As Boolean Implements IEngineProxy.ShowLabel
            Get
                Return _showLabel
            End Get
            Set(value As Boolean)

            End Set
        End Property

        Public Property Text As String Implements IEngineProxy.Text
            Get
                Return _vto.Text
            End Get
            Set(value As String)

            End Set
        End Property

        Private _layoutObject As LayoutObjectTypes.ILayoutObject = Nothing
        ''' <summary>
        ''' Unlike the other empty IEngineProxy setters, this one keeps the assigned layout object.
        ''' </summary>
        Public WriteOnly Property LayoutObject As LayoutObjectTypes.ILayoutObject Implements IEngineProxy.LayoutObject
            Set(value As LayoutObjectTypes.ILayoutObject)
                _layoutObject = value
            End Set
        End Property

        ''' <summary>
        ''' Transparent, Shadow and Visible accept values and discard them.
        ''' </summary>
        Public WriteOnly Property Transparent As Boolean Implements IEngineProxy.Transparent
            Set(value As Boolean)

            End Set
        End Property

        Public WriteOnly Property Shadow As Boolean Implements IEngineProxy.Shadow
            Set(value As Boolean)

            End Set
        End Property

        Public WriteOnly Property Visible As Boolean Implements IEngineProxy.Visible
            Set(value As Boolean)

            End Set
        End Property

        ''' <summary>
        ''' An auto-property that defaults to True and, unlike most setters here, keeps whatever
        ''' value is assigned.
        ''' </summary>
        Public Property Notify3D As Boolean = True Implements IEngineProxy.Notify3D

        ''' <inheritdoc />
        Public Sub AreaTypeChanged() Implements IEngineProxy.AreaTypeChanged
            ' Do nothing on purpose
        End Sub

        ''' <inheritdoc />
        Public Sub AttributesChanged() Implements IEngineProxy.AttributesChanged
            ' Do nothing on purpose
        End Sub

        ''' <inheritdoc />
        Public Sub [Delete]() Implements IEngineProxy.Delete
            ' Do nothing on purpose
        End Sub

        ''' <inheritdoc />
        Public Sub Lock() Implements IEngineProxy.Lock
            ' Do nothing on purpose
        End Sub

        ''' <inheritdoc />
        Public Sub Unlock() Implements IEngineProxy.Unlock
            ' Do nothing on purpose
        End Sub

    End Class
End Namespace
