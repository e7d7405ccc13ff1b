' Holds a physical layout object's area type, collision and flow flags, flow entry and exit
' points, label settings, attributes and file assets, and keeps them in step with an optional
' engine proxy. When UseProxy is set, setters store the value locally and then push it to the
' proxy. Name, FontSize and IsFlowMember are read from the proxy. RetrieveDataFromProxy and
' RetrieveLegacyDataFromProxy pull data the other way. Flow points are stored relative to the
' object's centre and become absolute by rotating them with the proxy's angle.
Imports Valvato.Vistable.TypeLibrary
Imports Valvato.Vistable.TypeLibrary.Primitives
Imports Valvato.Vistable.TypeLibrary.LayoutObjectTypes
Imports System.Runtime.Serialization

''' <summary>
''' IsReference makes the serializer keep object identity, so a shared object is written once and
''' cycles survive. The KnownType entries let the listed types be serialized where a member is typed
''' by a base class or an interface.
''' </summary>
<DataContract(IsReference:=True)> _
<KnownType(GetType(PositionDimension3DLayoutObjectBase))> _
<KnownType(GetType(FileAsset))> _
<KnownType(GetType(Valvato.Vistable.TypeLibrary.Structures.Attribute))> _
Public Class PhysicalLayoutObject
	Inherits PositionDimension3DLayoutObjectBase
	Implements IPhysicalLayoutObject

    Public Sub New(id As Guid, vistableType As String, Optional proxy As IEngineProxy = Nothing)
        MyBase.New(id, vistableType, proxy)
        ' These values start as Nothing so that RetrieveLegacyDataFromProxy treats them as unset
        ' and copies them from the proxy.
        _areaType = Nothing
        _isCollisionObject = Nothing
        _isFlowObject = Nothing
        _flowPointInRelative = Nothing
        _flowPointOutRelative = Nothing
        _showAreaLabel = Nothing
        _showLabel = Nothing
        _files = New List(Of IFileAsset)()
        ' A zero Width marks the safety size as not yet known, and RetrieveLegacyDataFromProxy
        ' then fills it from the proxy's old safety width and height.
        _originalSafetySize = New Cartesian3Dimension(0, 0)
    End Sub

	Public Sub New(proxy As IEngineProxy)
		MyBase.New(proxy)
        _areaType = Nothing
        _isCollisionObject = Nothing
        _isFlowObject = Nothing
        _flowPointInRelative = Nothing
        _flowPointOutRelative = Nothing
        _showAreaLabel = Nothing
        _showLabel = Nothing
        _files = New List(Of IFileAsset)()
        _originalSafetySize = New Cartesian3Dimension(0, 0)
    End Sub

	<DataMember()> Public Property MasterId As Guid Implements IPhysicalLayoutObject.MasterId

#Region "Defined in IPositionable"
	Public Overrides Property PosZ As Integer
		Get
			Return MyBase.PosZ
		End Get
		Set(value As Integer)
			MyBase.PosZ = value
		End Set
	End Property
#End Region

#Region "Defined in IPhysicalLayoutObject"
	Public ReadOnly Property IsFlowMember As Boolean Implements IPhysicalLayoutObject.IsFlowMember
		Get
			' Only the proxy can answer this; without one the getter throws NotSupportedException,
			' so the IsFlowObject setter also needs a proxy.
			If UseProxy Then
				Return proxy.IsFlowMember
			Else
				Throw New NotSupportedException()
			End If
		End Get
	End Property

	<DataMember(Name:="AreaType")> Private _areaType As String
	Public Property AreaType As String Implements IPhysicalLayoutObject.AreaType
		Get
            Return _areaType
		End Get
		Set(value As String)
            ' VB string comparison treats Nothing and "" as equal, so assigning "" to an unset
            ' area type stores nothing and raises no AreaTypeChanged.
            If _areaType <> value Then
                _areaType = value
                If UseProxy Then proxy.AreaTypeChanged()
            End If
		End Set
	End Property

	<DataMember(Name:="IsCollisionObject")> Private _isCollisionObject As Boolean?
	Public Property IsCollisionObject As Boolean? Implements IPhysicalLayoutObject.IsCollisionObject
		Get
			Return _isCollisionObject
		End Get
		Set(value As Boolean?)
			' Assigning Nothing is ignored, so once set the flag can be changed but not cleared
			' here.
			If value.HasValue Then
				_isCollisionObject = value
			End If
		End Set
	End Property

	<DataMember(Name:="IsFlowObject")> Private _isFlowObject As Boolean?
	Public Property IsFlowObject As Boolean? Implements IPhysicalLayoutObject.IsFlowObject
		Get
			Return _isFlowObject
		End Get
		Set(value As Boolean?)
			' IsFlowMember is checked first, so flow members keep their flag, Nothing is ignored,
			' and the setter throws when no proxy is used.
			If IsFlowMember OrElse Not value.HasValue Then Return
			_isFlowObject = value

		End Set
	End Property

	<DataMember(Name:="FlowPointInRelative")> Private _flowPointInRelative As Position
	Public Property FlowPointInRelative(Optional ByVal allowNullableRead As Boolean = False) As Position Implements IPhysicalLayoutObject.FlowPointInRelative
		Get
			' Unless allowNullableRead is passed, a missing point is stored as the centre (0, 0),
			' after which RetrieveLegacyDataFromProxy no longer fills it from the proxy.
			If _flowPointInRelative Is Nothing AndAlso Not allowNullableRead Then _flowPointInRelative = New Position(0, 0)
			Return _flowPointInRelative
		End Get
		Set(value As Position)
            If value IsNot Nothing Then
                With value
                    ' Coordinates are fractions of the object's size measured from its centre and
                    ' must lie in -0.5..0.5. A point such as (0.6, 0.2) is replaced entirely by
                    ' (0, 0), and Nothing leaves the stored point unchanged.
                    If .X < -0.5 OrElse .X > 0.5 OrElse .Y < -0.5 OrElse .Y > 0.5 Then
                        value = New Position(0, 0)
                    End If
                End With
                _flowPointInRelative = value
            End If
		End Set
	End Property

	<DataMember(Name:="FlowPointOutRelative")> Private _flowPointOutRelative As Position
	Public Property FlowPointOutRelative(Optional ByVal allowNullableRead As Boolean = False) As Position Implements IPhysicalLayoutObject.FlowPointOutRelative
		Get
			If _flowPointOutRelative Is Nothing AndAlso Not allowNullableRead Then _flowPointOutRelative = New Position(0, 0)
			Return _flowPointOutRelative
		End Get
		Set(value As Position)
            If value IsNot Nothing Then
                With value
                    If .X < -0.5 OrElse .X > 0.5 OrElse .Y < -0.5 OrElse .Y > 0.5 Then
                        value = New Position(0, 0)
                    End If
                End With
                _flowPointOutRelative = value
            End If
        End Set
	End Property

	Public ReadOnly Property FlowPointIn As Position Implements IPhysicalLayoutObject.FlowPointIn
		Get
			' X is scaled by the proxy's width and Y by its length, rotated by the angle in
			' degrees, then shifted by the proxy's position. Example: angle 90, width 10, length
			' 4, position (100, 50) and relative (0.5, 0) give crX 5, crY 0 and a result of about
			' (100, 55).
			Dim phi As Double = Proxy.Angle * Math.PI / 180
			Dim w As Double = Proxy.Width
			Dim l As Double = Proxy.Length

			' Absolutes rechtwinkliges Koordinaten-System (x0, y0) ==> unverdreht 
			Dim posCenter As New Position(0, 0)
			If Me.FlowPointInRelative IsNot Nothing Then
				posCenter = Me.FlowPointInRelative ' Position relativ zum Mittelpunkt

			End If
			Dim relX As Double = posCenter.X.Value
			Dim relY As Double = posCenter.Y.Value

			Dim crX As Double = relX * w
			Dim crY As Double = relY * l

			Dim phiCosine As Double = Math.Cos(phi)
			Dim phiSine As Double = Math.Sin(phi)

			' Rotations-Matrix (x1,y1) ==> verdreht für X-Y-Koordinaten System 
			Return New Position(Proxy.PosX + crX * phiCosine - crY * phiSine, Proxy.PosY + crY * phiCosine + crX * phiSine)

		End Get
	End Property

	Public ReadOnly Property FlowPointOut As Position Implements IPhysicalLayoutObject.FlowPointOut
		Get
			' This is the same transformation as FlowPointIn, applied to the outflow point;
			' geometry comes from Proxy, not from local fields.
			Dim phi As Double = Proxy.Angle * Math.PI / 180
			Dim w As Double = Proxy.Width
			Dim l As Double = Proxy.Length

			' Absolutes rechtwinkliges Koordinaten-System (x0, y0) ==> unverdreht 
			Dim posCenter As New Position(0, 0)
			If Me.FlowPointOutRelative IsNot Nothing Then
				posCenter = Me.FlowPointOutRelative ' Position relativ zum Mittelpunkt

			End If
			Dim relX As Double = posCenter.X.Value
			Dim relY As Double = posCenter.Y.Value

			Dim crX As Double = relX * w
			Dim crY As Double = relY * l

			Dim phiCosine As Double = Math.Cos(phi)
			Dim phiSine As Double = Math.Sin(phi)

			' Rotations-Matrix (x1,y1) ==> verdreht für X-Y-Koordinaten System 
			Return New Position(Proxy.PosX + crX * phiCosine - crY * phiSine, Proxy.PosY + crY * phiCosine + crX * phiSine)

		End Get
	End Property

	<DataMember(Name:="Name")> Protected _name As String
	Public Overloads Property Name As String Implements IPhysicalLayoutObject.Name
		Get
            ' With a proxy, the name is re-read from it on every get and cached in _name.
            If UseProxy Then
                _name = proxy.Name
            End If
            Return _name
		End Get
		Set(value As String)
            ' Blank names are rejected, and accepted names are stored trimmed both locally and in
            ' the proxy, so "  Press 1 " becomes "Press 1".
            If String.IsNullOrWhiteSpace(value) Then
                Throw New ArgumentException("NamedType: non-empty/-whitespace string required for Name")
            End If
            _name = value.Trim()
            If UseProxy Then
                proxy.Name = value.Trim()
            End If
		End Set
	End Property

	<DataMember(Name:="FontSize")> Private _fontSize As Decimal
	Public Property FontSize As Decimal? Implements IPhysicalLayoutObject.FontSize
		Get
			' The size can only be read through the proxy; without one the getter throws
			' NotSupportedException.
			If UseProxy Then
				Return proxy.FontSize
			Else
                Throw New NotSupportedException()
			End If
		End Get
		Set(value As Decimal?)
            ' The setter reads value.Value, so it expects a Decimal? that holds a value.
            _fontSize = value.Value
            If UseProxy Then
                proxy.FontSize = value.Value
            End If
		End Set
	End Property

	<DataMember(Name:="ShowAreaLabel")> Protected _showAreaLabel As Boolean?
	Public Overloads Property ShowAreaLabel As Boolean? Implements IPhysicalLayoutObject.ShowAreaLabel
		Get
			' An unset flag reads as False and is stored as False, so a later legacy retrieval
			' keeps False instead of taking the proxy's value.
			If Not _showAreaLabel.HasValue Then _showAreaLabel = False
			Return _showAreaLabel
		End Get
		Set(value As Boolean?)
            _showAreaLabel = value
            If UseProxy Then
                proxy.ShowAreaLabel = value.Value
            End If
		End Set
	End Property

	<DataMember(Name:="ShowLabel")> Protected _showLabel As Boolean?
	Public Overloads Property ShowLabel As Boolean? Implements IPhysicalLayoutObject.ShowLabel
		Get
			If Not _showLabel.HasValue Then _showLabel = False
			Return _showLabel
		End Get
		Set(value As Boolean?)
            _showLabel = value
            If UseProxy Then
                proxy.ShowLabel = value.Value
            End If
		End Set
	End Property
#End Region

#Region "Font Resizing Implementation"
	Public Sub DecreaseFontSize() Implements INamedType.DecreaseFontSize
		' Change local data:
		FontSize = CType(CType(FontSize, Double?) / 1.4, Decimal?)
	End Sub

	Public Sub IncreaseFontSize() Implements INamedType.IncreaseFontSize
		' Change local data:
		FontSize = CType(CType(FontSize, Double?) * 1.4, Decimal?)
	End Sub

	Public Sub EqualizeFontSize() Implements INamedType.EqualizeFontSize
	End Sub
#End Region

#Region "IAttributeType implementation"
	<DataMember(Name:="Attributes")> Private _attributes As Dictionary(Of String, ILayoutObjectAttribute)
	Public Property Attributes As Dictionary(Of String, ILayoutObjectAttribute) Implements IAttributeType.Attributes
		Get
			' The dictionary is created lazily so callers never receive Nothing. Assigning a whole
			' dictionary notifies the proxy once.
			If _attributes Is Nothing Then _attributes = New Dictionary(Of String, ILayoutObjectAttribute)()
			Return _attributes
		End Get
		Set(value As Dictionary(Of String, ILayoutObjectAttribute))
			_attributes = value
			If UseProxy AndAlso ( proxy IsNot Nothing ) Then
                proxy.AttributesChanged()
            End If
		End Set
	End Property

	Public Sub AttributesAdd(value As ILayoutObjectAttribute) Implements IAttributeType.AttributesAdd
		If value Is Nothing OrElse value.Name Is Nothing OrElse value.Name.Length < 1 Then Return

		If _attributes Is Nothing Then _attributes = New Dictionary(Of String, ILayoutObjectAttribute)()
		' Adding under an existing name replaces the old entry instead of throwing, and each
		' accepted add notifies the proxy.
		If _attributes.ContainsKey(value.Name) Then
			_attributes.Remove(value.Name)
		End If
		_attributes.Add(value.Name, value)

		If UseProxy AndAlso (proxy IsNot Nothing) Then proxy.AttributesChanged()
	End Sub

	Public Sub AttributesRemove(name As String) Implements IAttributeType.AttributesRemove
		If _attributes Is Nothing Then _attributes = New Dictionary(Of String, ILayoutObjectAttribute)()
		' Removing an unknown name changes nothing, but the proxy is still notified.
		If _attributes.ContainsKey(name) Then _attributes.Remove(name)

		If UseProxy AndAlso (proxy IsNot Nothing) Then proxy.AttributesChanged()
	End Sub
#End Region

#Region "IFileAssetType implementation"
    <DataMember(Name:="Files")> Private _files As List(Of IFileAsset)
    Public Property Files As List(Of IFileAsset) Implements IFileAssetType.Files
        Get
            ' Both constructors start with an empty list; the setter replaces it without notifying
            ' the proxy.
            Return _files
        End Get
        Set(value As List(Of IFileAsset))
            _files = value
        End Set
    End Property
#End Region

	<DataMember(Name:="OriginalSafetySize")> Private _originalSafetySize As Cartesian3Dimension
	Public Property OriginalSafetySize As Cartesian3Dimension Implements IResourceType.OriginalSafetySize
		Get
            Return _originalSafetySize
		End Get
        Set(value As Cartesian3Dimension)
            _originalSafetySize = value
        End Set
	End Property

	Public Overrides Sub RetrieveDataFromProxy()
		Try
			' Retrieve the single/multiple x shape data:
			' This has to be done first! - if too far from center (to value)
			MyBase.RetrieveDataFromProxy()
		Catch ofe As OverflowException
			Throw New OverflowException("Error Mybase.RetrieveDataFromProxy. Maybe this shape is far out of bounds.", ofe)
		Catch ex As Exception
			Throw ex
		End Try

        If UseProxy Then
            _name = proxy.Name
        End If
    End Sub

	Public Overrides Sub RetrieveLegacyDataFromProxy()
		MyBase.RetrieveLegacyDataFromProxy()

		' CType requires the proxy to implement ILegacyVisioProxy and throws InvalidCastException
		' otherwise.
		Dim p As ILegacyVisioProxy = CType(proxy, ILegacyVisioProxy)

		' This could be the initial data retrieval from proxy to layoutobject...
		If _flowPointInRelative Is Nothing Then _flowPointInRelative = p.FlowPointInRelative
		If _flowPointOutRelative Is Nothing Then _flowPointOutRelative = p.FlowPointOutRelative
		If Not _isCollisionObject.HasValue Then _isCollisionObject = p.IsCollisionObject
		If Not _isFlowObject.HasValue Then _isFlowObject = p.IsFlowObject
		If Not _showLabel.HasValue Then _showLabel = p.ShowLabel
		If Not _showAreaLabel.HasValue Then _showAreaLabel = p.ShowAreaLabel
		If _attributes Is Nothing Then _attributes = p.Attributes
		If _areaType Is Nothing Then _areaType = p.AreaType

		' A 3D file path is taken from the proxy only for type "Unbekannt" objects with no files
		' yet. A blank path adds nothing, and other paths are stored trimmed.
		If _files.Count = 0 AndAlso VistableType = "Unbekannt" Then
			Dim f As String = p.PathTo3DFile

			If f.Trim.Length > 0 Then
				_files.Add(New FileAsset(f.Trim))
			End If

			f = Nothing
		End If

		If _originalSafetySize.Width = 0 Then _originalSafetySize = New Cartesian3Dimension(p.SafetyOldWidth, p.SafetyOldHeight)

		p = Nothing
	End Sub
End Class
