' Image is a serializable 3D layout object that carries shadow and transparency flags, a master id
' and a list of file assets. Its files sit in its master's folder, so RootMasterId simply returns
' MasterId. Both constructors start with an empty Files list, and RetrieveLegacyDataFromProxy adds
' to that list from a legacy proxy after the base class has pulled its own data.
Imports System.Runtime.Serialization
Imports Valvato.Vistable.TypeLibrary
Imports Valvato.Vistable.TypeLibrary.LayoutObjectTypes
Imports Valvato.Vistable.TypeLibrary.Primitives

''' <summary>
''' IsReference keeps object identity during data-contract serialization, so an instance reached
''' twice is written once and restored as one shared object.
''' </summary>
<DataContract(IsReference:=True), KnownTypeAttribute(GetType(PositionDimension3DLayoutObjectBase)), KnownTypeAttribute(GetType(FileAsset))>
Public Class Image
    Inherits PositionDimension3DLayoutObjectBase
    Implements IImage

#Region "Properties"
    <DataMember()>
    Public Property Shadow As Nullable(Of Boolean) Implements I3DType.Shadow

    <DataMember()>
    Public Property Transparent As Nullable(Of Boolean) Implements I3DType.Transparent

    <DataMember()>
    Public Property MasterId As Guid Implements IImage.MasterId

    ''' <summary>
    ''' The image's files lie in the folder of its master.
    ''' </summary>
    Public ReadOnly Property RootMasterId As Guid Implements IImage.RootMasterId
        Get
            Return MasterId
        End Get
    End Property

    Private _files As List(Of IFileAsset)
    <DataMember()>
    Public Property Files As List(Of IFileAsset) Implements IFileAssetType.Files
        Get
            Return _files
        End Get
        Set(value As List(Of IFileAsset))
            _files = value
        End Set
    End Property

#End Region

#Region "Constructor"
    Public Sub New(id As Guid, Optional proxy As IEngineProxy = Nothing)
        MyBase.New(id, "Image", proxy)
        _files = New List(Of IFileAsset)
    End Sub

    Public Sub New(proxy As IEngineProxy)
        MyBase.New(proxy)
        _files = New List(Of IFileAsset)
    End Sub

#End Region

#Region "Methods"
    Public Overrides Sub RetrieveLegacyDataFromProxy()
        MyBase.RetrieveLegacyDataFromProxy()

        ' The cast throws if Proxy is not an ILegacyVisioProxy. Each call appends one more
        ' FileAsset for the proxy's 3D file path rather than replacing earlier entries.
        Dim legacyProxy = CType(MyBase.Proxy, ILegacyVisioProxy)
        _files.Add(New FileAsset(legacyProxy.PathTo3DFile))
    End Sub
#End Region

End Class
