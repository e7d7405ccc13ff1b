Imports System.ComponentModel
Imports System.IO
Imports System.Runtime.Serialization
Imports Valvato.Vistable.TypeLibrary
Imports Valvato.Vistable.TypeLibrary.LayoutObjectTypes
Imports Valvato.Vistable.TypeLibrary.Primitives

''' <summary>
''' Base of all layout objects: identity, type, color, layer, group and lock state, and the
''' optional engine proxy the values are read from and written to.
''' </summary>
<DataContract(IsReference:=True)>
<KnownType(GetType(LayerImplementation))>
Public MustInherit Class LayoutObjectBase
    Implements ILayoutObject

    <DataMember(Name:="Guid")>
    Private _guid As Guid

    <DataMember(Name:="VistableType")>
    Private _vistableType As String

    <DataMember(Name:="Color2D")>
    Private _color2D As String

    ''' <summary>
    ''' The layer (an ILayer); NetworkNode stores an empty text in its place when it is written.
    ''' </summary>
    <DataMember(Name:="Layer")>
    Protected _layer As Object

    <DataMember(Name:="HeadOfGroup")>
    Private _headOfGroup As Guid

    <DataMember(Name:="IsLocked")>
    Private _isLocked As Boolean?

    <DataMember(Name:="LoiReference")>
    Private _loiReference As String

    Private _isDeletionPending As Boolean
    Private _proxy As IEngineProxy
    Private _useProxy As Boolean = True

    Sub New(id As Guid, vistableType As String, Optional proxy As IEngineProxy = Nothing)
        _guid = id
        _vistableType = vistableType
        _proxy = proxy
        If proxy IsNot Nothing Then RetrieveDataFromProxy()
    End Sub

    Sub New(proxy As IEngineProxy)
        _proxy = proxy
        If proxy IsNot Nothing Then RetrieveDataFromProxy()
    End Sub

    Public ReadOnly Property Guid As Guid Implements ILayoutObject.Guid
        Get
            Return _guid
        End Get
    End Property

    Public ReadOnly Property VistableType As String Implements ILayoutObject.VistableType
        Get
            Return _vistableType
        End Get
    End Property

    Public Property Color2D As String Implements ILayoutObject.Color2D
        Get
            If UseProxy Then _color2D = Proxy.Color2D
            Return _color2D
        End Get
        Set(value As String)
            If UseProxy Then Proxy.Color2D = value
            _color2D = value
        End Set
    End Property

    <Browsable(False)>
    Public Property Layer As ILayer Implements ILayoutObject.Layer
        Get
            If UseProxy Then _layer = Proxy.Layer
            Return TryCast(_layer, ILayer)
        End Get
        Set(value As ILayer)
            If UseProxy Then Proxy.Layer = value
            _layer = value
        End Set
    End Property

    Public Property HeadOfGroup As Guid Implements ILayoutObject.HeadOfGroup
        Get
            Return _headOfGroup
        End Get
        Set(value As Guid)
            _headOfGroup = value
        End Set
    End Property

    Public Property LoiReference As String Implements ILayoutObject.LoiReference
        Get
            Return _loiReference
        End Get
        Set(value As String)
            _loiReference = value
        End Set
    End Property

    ''' <summary>
    ''' Nothing until set or read from a legacy proxy.
    ''' </summary>
    Public Property IsLocked(Optional allowNullableRead As Boolean = False) As Boolean? Implements ILayoutObject.IsLocked
        Get
            Return _isLocked
        End Get
        Set(value As Boolean?)
            _isLocked = value
        End Set
    End Property

    Public ReadOnly Property IsDeletionPending As Boolean Implements ILayoutObject.IsDeletionPending
        Get
            Return _isDeletionPending
        End Get
    End Property

    <Browsable(False)>
    Public Property Proxy As IEngineProxy Implements ILayoutObject.Proxy
        Get
            Return _proxy
        End Get
        Set(value As IEngineProxy)
            _proxy = value
        End Set
    End Property

    ''' <summary>
    ''' True only while a proxy is set and synchronisation is not switched off.
    ''' </summary>
    <Browsable(False)>
    Public Property UseProxy As Boolean Implements ILayoutObject.UseProxy
        Get
            Return _useProxy AndAlso _proxy IsNot Nothing
        End Get
        Set(value As Boolean)
            _useProxy = value
        End Set
    End Property

    ''' <summary>
    ''' Marks the object for deletion and deletes it in the engine.
    ''' </summary>
    Public Sub Delete() Implements ILayoutObject.Delete
        _isDeletionPending = True
        If UseProxy Then Proxy.Delete()
    End Sub

    ''' <summary>
    ''' Reads identity, type, color and layer from the proxy.
    ''' </summary>
    Public Overridable Sub RetrieveDataFromProxy() Implements ILayoutObject.RetrieveDataFromProxy
        If Not UseProxy Then Exit Sub
        _guid = Proxy.Guid
        _vistableType = Proxy.VistableType
        _color2D = Proxy.Color2D
        _layer = Proxy.Layer
    End Sub

    ''' <summary>
    ''' Reads the values only an ILegacyVisioProxy has; the proxy must be one.
    ''' </summary>
    Public Overridable Sub RetrieveLegacyDataFromProxy()
        If Not _isLocked.HasValue Then _isLocked = CType(Proxy, ILegacyVisioProxy).IsLocked
    End Sub

    Public Function AsPositionType() As IPositionType Implements ILayoutObject.AsPositionType
        Return TryCast(Me, IPositionType)
    End Function

    Public Function AsDimensionType() As IDimensionType Implements ILayoutObject.AsDimensionType
        Return TryCast(Me, IDimensionType)
    End Function

    Public Function As3DType() As I3DType Implements ILayoutObject.As3DType
        Return TryCast(Me, I3DType)
    End Function

    Public Function AsNamedType() As INamedType Implements ILayoutObject.AsNamedType
        Return TryCast(Me, INamedType)
    End Function

    Public Function AsPhysicalLayoutObject() As IPhysicalLayoutObject Implements ILayoutObject.AsPhysicalLayoutObject
        Return TryCast(Me, IPhysicalLayoutObject)
    End Function

    ''' <summary>
    ''' A copy of the stored values under the given Guid, without proxy.
    ''' </summary>
    Public Function CopyToNew(newGuid As Guid) As ILayoutObject Implements ILayoutObject.CopyToNew
        Dim layer = TryCast(_layer, ILayer)
        Dim serializer As New DataContractSerializer(Me.GetType(), If(layer Is Nothing, Type.EmptyTypes, {layer.GetType()}))
        Using ms As New MemoryStream()
            serializer.WriteObject(ms, Me)
            ms.Position = 0
            Dim copy = CType(serializer.ReadObject(ms), LayoutObjectBase)
            copy._guid = newGuid
            ' A layer of another kind (017's over a page layer) is carried as the LayerImplementation it stands for.
            If layer IsNot Nothing AndAlso TypeOf layer IsNot LayerImplementation Then copy._layer = New LayerImplementation(layer.Name) With {.Color = layer.Color, .IsVisible = layer.IsVisible, .IsLocked = layer.IsLocked}
            Return copy
        End Using
    End Function

    Public Function CopyToNew() As ILayoutObject Implements ILayoutObject.CopyToNew
        Return CopyToNew(System.Guid.NewGuid())
    End Function

End Class
