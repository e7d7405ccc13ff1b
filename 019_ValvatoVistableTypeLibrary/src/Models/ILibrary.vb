Imports System.Collections.ObjectModel

Namespace Models
    ''' <summary>
    ''' Library element that inherits IHierarchyElement and exposes its catalogs as a collection.
    ''' </summary>
    Public Interface ILibrary
        Inherits IHierarchyElement
        Property BasePath As String
        Property FileName As String
        ''' <summary>
        ''' FilePath has no setter. Change BasePath and FileName instead.
        ''' </summary>
        ReadOnly Property FilePath As String
        ''' <summary>
        ''' ObservableCollection raises CollectionChanged whenever a catalog is added, removed or
        ''' replaced, so listeners see edits to this list.
        ''' </summary>
        Property Catalogs As ObservableCollection(Of ICatalog)
        Function GetAllCatalogs() As List(Of ICatalog)
        Function GetCatalogsContainingMaster(m As IMaster) As List(Of ICatalog)
        Sub Serialize()
        Sub Serialize(path As String)
    End Interface
End Namespace
