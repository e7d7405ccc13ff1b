Imports System.Collections.ObjectModel
Imports System.Threading.Tasks
Imports Valvato.Vistable.TypeLibrary.LayoutObjectTypes

Namespace Models
    Public Interface IRepositoryProviderService

        Event RepositoryChanged()

        Property Repositories() As ObservableCollection(Of IRepository)

        Function AddRepository(path As String) As IRepository

        Function CheckRepoPath(path As String) As Boolean

        Function DefaultRepository() As IRepository

        ''' <summary>
        ''' Lets code outside the implementing class raise RepositoryChanged.
        ''' </summary>
        Sub RaiseRepositoryChanged()

        Sub RefreshRepository(repo As IRepository)

        Sub ResetAndLoad()

        ''' <summary>
        ''' Contains all masters found in repositories. Waits until initialisation is complete.
        ''' </summary>
        ''' <value>ObservableCollection(Of IMaster)</value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Property Masters As ObservableCollection(Of IMaster)

        ''' <summary>
        ''' Ein Cliboard mit den zuletzt kopierten Stamm-Vorlagen. Wird von der UI nicht direkt genutzt.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Property Clipboard As ObservableCollection(Of IMaster)

        Function LoadMastersAsync(catalog As ICatalog) As Task(Of List(Of IMaster))

        Function LoadSingleMasterAsync(id As Guid) As Task(Of IMaster)

        ''' <summary>
        ''' This overload is a Sub, so callers cannot await it or get its result. The catalog
        ''' overload returns a Task.
        ''' </summary>
        Sub LoadMastersAsync(library As ILibrary)

        Function Get3DAssetFilePath(lo As IPhysicalLayoutObject) As String

        Function GetMaster(plo As IPhysicalLayoutObject) As IMaster

        ''' <summary>
        ''' Returns a list of all catalogs that are part of itself or its libraries (recursively), with a writable FilePath
        ''' </summary>
        ''' <returns>List(Of ICatalog)</returns>
        ''' <remarks></remarks>
        Function GetWritableCatalogs() As List(Of ICatalog)

        Sub StopService()

        ''' <summary>
        ''' Export takes the concrete Catalog and Master types, not ICatalog and IMaster, so other
        ''' implementations cannot be passed in.
        ''' </summary>
        Function ExportVtcAsync(catalog As Catalog, outputFilePath As String) As Task(Of Boolean)

        Function ExportVtmAsync(master As Master, outputFilePath As String) As Task(Of Boolean)

        ''' <summary>
        ''' Returns Boolean?, unlike the other imports, so callers must handle Nothing as a third
        ''' outcome.
        ''' </summary>
        Function ImportVtcAsync(ByVal file As String, ByVal library As ILibrary) As Task(Of Boolean?)

        Function LoadAllMasters() As Tuple(Of Long, Long)

        Function GetCatalog(catalogId As Guid) As ICatalog

        Function GetCatalogs(value As IMaster) As List(Of ICatalog)

        Function GetLayoutString(value As IMaster) As String

        Function IsValvatoMaster(masterId As Guid) As Boolean

        Function IsValvatoMaster(m As Master) As Boolean

        Function ImportVtmAsync(ByVal file As String, ByVal catalog As ICatalog) As Task(Of Boolean)
    End Interface
End Namespace
