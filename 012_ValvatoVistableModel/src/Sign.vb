' Represents a sign layout object that shares the positional base with PhysicalLayoutObject but
' keeps its own attribute dictionary and file list. Attribute changes are reported to the proxy
' through AttributesChanged, while name, font size and label flags are plain stored values. Data
' arrives from the proxy via RetrieveDataFromProxy and RetrieveLegacyDataFromProxy.
Imports Valvato.Vistable.TypeLibrary
Imports Valvato.Vistable.TypeLibrary.Primitives
Imports Valvato.Vistable.TypeLibrary.LayoutObjectTypes
Imports System.Runtime.Serialization

''' <summary>
''' Uses the same serialization setup as PhysicalLayoutObject: preserved references plus known types
''' for the base class, file assets and attributes.
''' </summary>
<DataContract(IsReference:=True)> _
<KnownType(GetType(PositionDimension3DLayoutObjectBase))> _
<KnownType(GetType(FileAsset))> _
<KnownType(GetType(Valvato.Vistable.TypeLibrary.Structures.Attribute))> _
Public Class Sign
	Inherits PositionDimension3DLayoutObjectBase
    Implements IAttributeType, IFileAssetType, INamedType

    Public Sub New(id As Guid, Optional proxy As IEngineProxy = Nothing)
        MyBase.New(id, "Sign", proxy)
        _files = New List(Of IFileAsset)()
    End Sub

	Public Sub New(proxy As IEngineProxy)
		MyBase.New(proxy)
        _files = New List(Of IFileAsset)()
    End Sub

	<DataMember()> Public Property MasterId As Guid

	''' <summary>
	''' These INamedType members are plain auto-properties with no trimming, validation or proxy
	''' calls. They carry no DataMember, so they are not serialized.
	''' </summary>
	Public Property Name As String Implements INamedType.Name

	Public Property FontSize As Decimal? Implements INamedType.FontSize

	Public Property ShowAreaLabel As Boolean? Implements INamedType.ShowAreaLabel

	Public Property ShowLabel As Boolean? Implements INamedType.ShowLabel

#Region "IAttributeType implementation - implemented locally, because this type of layout object does not implement ILayoutObject."
	<DataMember(Name:="Attributes")> Private _attributes As Dictionary(Of String, ILayoutObjectAttribute)
	Public Property Attributes As Dictionary(Of String, ILayoutObjectAttribute) Implements IAttributeType.Attributes
		Get
			' Created lazily, as in PhysicalLayoutObject, so callers never see Nothing.
			If _attributes Is Nothing Then
				_attributes = New Dictionary(Of String, ILayoutObjectAttribute)()
			End If
			Return _attributes
		End Get
		Set(value As Dictionary(Of String, ILayoutObjectAttribute))
			_attributes = value
			If Me.UseProxy AndAlso (proxy IsNot Nothing) Then
				proxy.AttributesChanged()
			End If
		End Set
	End Property

	Public Sub AttributesAdd(value As ILayoutObjectAttribute) Implements IAttributeType.AttributesAdd
		If value Is Nothing OrElse value.Name Is Nothing OrElse value.Name.Length < 1 Then Return

		If _attributes Is Nothing Then
			_attributes = New Dictionary(Of String, ILayoutObjectAttribute)()
		End If

		' An entry with the same name is replaced, and each accepted add notifies the proxy.
		If _attributes.ContainsKey(value.Name) Then
			_attributes.Remove(value.Name)
		End If
		_attributes.Add(value.Name, value)

		If Me.UseProxy AndAlso (proxy IsNot Nothing) Then
			proxy.AttributesChanged()
		End If
	End Sub

	Public Sub AttributesRemove(name As String) Implements IAttributeType.AttributesRemove
		If _attributes Is Nothing Then
			_attributes = New Dictionary(Of String, ILayoutObjectAttribute)()
		End If

		' An unknown name is ignored, but the proxy is still notified.
		If _attributes.ContainsKey(name) Then
			_attributes.Remove(name)
		End If

		If Me.UseProxy AndAlso (proxy IsNot Nothing) Then
			proxy.AttributesChanged()
		End If
	End Sub
#End Region

    <DataMember(Name:="Files")> Private _files As List(Of IFileAsset)
    Public Property Files As List(Of IFileAsset) Implements IFileAssetType.Files
        Get
            Return _files
        End Get
        Set(value As List(Of IFileAsset))
            _files = value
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

        End If
    End Sub

    Public Overrides Sub RetrieveLegacyDataFromProxy()
        MyBase.RetrieveLegacyDataFromProxy()

        Dim p As ILegacyVisioProxy = CType(proxy, ILegacyVisioProxy)

        ' This could be the initial data retrieval from proxy to layoutobject...
        If _attributes Is Nothing Then _attributes = p.Attributes

        ' A trimmed, non-blank 3D file path is added only when the list is empty and the type is
        ' "Sign", the type the first constructor passes.
        If _files.Count = 0 AndAlso VistableType = "Sign" Then
            Dim f As String = p.PathTo3DFile

            If f.Trim.Length > 0 Then
                _files.Add(New FileAsset(f.Trim))
            End If

            f = Nothing
        End If

        p = Nothing
    End Sub

#Region "Font Resizing Implementation"
	Public Sub DecreaseFontSize() Implements INamedType.DecreaseFontSize
	End Sub

	Public Sub IncreaseFontSize() Implements INamedType.IncreaseFontSize
	End Sub

	Public Sub EqualizeFontSize() Implements INamedType.EqualizeFontSize
	End Sub
#End Region

End Class
