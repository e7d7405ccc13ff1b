Imports System.Collections.ObjectModel
Imports System.IO
Imports System.Runtime.Serialization
Imports Valvato.Vistable.TypeLibrary.Storage

Namespace Models
    ''' <summary>
    ''' A library of a repository: the catalogs stored in one *.models.library.xml file.
    ''' </summary>
    <DataContract(IsReference:=True), KnownType(GetType(Catalog))>
    Public Class Library
        Inherits HierarchyElementBase
        Implements ILibrary

        ''' <summary>
        ''' A library stored in the given file.
        ''' </summary>
        Public Sub New(filePath As String)
            BasePath = Path.GetDirectoryName(filePath)
            FileName = Path.GetFileName(filePath)
        End Sub

        ''' <summary>
        ''' A library in the repository's folder; FileName is set by the caller.
        ''' </summary>
        Public Sub New(repository As IRepository)
            BasePath = repository.BasePath
            Parent = repository
        End Sub

        ''' <summary>
        ''' Reads a library file; its catalogs get this library as Library and Parent.
        ''' </summary>
        Public Shared Function Deserialize(filePath As String, repository As IRepository) As Library
            Dim l As Library = DataStorage(Of Library).Load(filePath)
            l.BasePath = Path.GetDirectoryName(filePath)
            l.FileName = Path.GetFileName(filePath)
            l.Parent = repository
            For Each c In l.GetAllCatalogs()
                c.Library = l
            Next
            For Each c In l.Catalogs
                c.Parent = l
            Next
            Return l
        End Function

        Public Property BasePath As String Implements ILibrary.BasePath
        Public Property FileName As String Implements ILibrary.FileName

        Public ReadOnly Property FilePath As String Implements ILibrary.FilePath
            Get
                Return Path.Combine(BasePath, FileName)
            End Get
        End Property

        <DataMember()> Public Property Catalogs As New ObservableCollection(Of ICatalog) Implements ILibrary.Catalogs

        Public Overrides ReadOnly Property Caption As String
            Get
                Return Path.GetFileNameWithoutExtension(FileName)
            End Get
        End Property

        ''' <summary>
        ''' All catalogs of the library, at any depth.
        ''' </summary>
        Public Function GetAllCatalogs() As List(Of ICatalog) Implements ILibrary.GetAllCatalogs
            Dim result As New List(Of ICatalog)
            For Each c In Catalogs
                result.Add(c)
                result.AddRange(c.GetAllSubCatalogs())
            Next
            Return result
        End Function

        Public Function GetCatalogsContainingMaster(m As IMaster) As List(Of ICatalog) Implements ILibrary.GetCatalogsContainingMaster
            Return GetAllCatalogs().Where(Function(c) c.Masters.Contains(m.Guid)).ToList()
        End Function

        Public Sub Serialize() Implements ILibrary.Serialize
            Serialize(FilePath)
        End Sub

        Public Sub Serialize(path As String) Implements ILibrary.Serialize
            DataStorage(Of Library).Save(Me, path)
        End Sub

    End Class
End Namespace
