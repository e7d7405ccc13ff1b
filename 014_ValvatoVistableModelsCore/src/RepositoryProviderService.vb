' Keeps the in-memory set of model repositories, their libraries and catalogs, and the loaded
' masters, and offers lookup, import and export over them. ResetAndLoad, which the constructor
' calls, clears this state. It adds the local repository first and then the configured ones, loads
' libraries, and starts a background task that waits on a cross-process named event.
' RaiseRepositoryChanged sets that event and flags it as this process's own, so only signals from
' other processes are marshalled to the captured context as RepositoryChanged. Masters are loaded
' on demand by several loaders that skip guids already in Masters, and _catalogs maps each master
' guid to the catalogs that list it. Exports zip master folders plus a temporary library file, and
' imports unpack them into a target library or fall back to external converters.
Imports System.IO
Imports System.Collections.ObjectModel
Imports System.Threading
Imports System.Runtime.Serialization
Imports Valvato.Core
Imports Valvato.Core.IO
Imports Valvato.Core.Logging
Imports Valvato.Core.Utils
Imports Valvato.Vistable.Model
Imports Valvato.Vistable.TypeLibrary.Models
Imports Valvato.Vistable.TypeLibrary
Imports Valvato.Vistable.TypeLibrary.LayoutObjectTypes
Imports Valvato.Vistable.TypeLibrary.Primitives
Imports Valvato.Vistable.TypeLibrary.Storage

Public Class RepositoryProviderService
    Implements IRepositoryProviderService
    ''' <summary>
    ''' Name of the one-catalog library file written into VTM archives; ImportVtmAsync checks for an
    ''' archive entry containing this name to choose between the current and the legacy import path.
    ''' </summary>
    Const SingleMasterLibraryFileName As String = "singlemaster.models.library.xml"
    ''' <summary>
    ''' Maps a master guid to the catalogs that reference it. LinkMasterToCatalog fills it,
    ''' GetCatalogs reads it and ResetAndLoad clears it.
    ''' </summary>
    Private _catalogs As Dictionary(Of Guid, List(Of ICatalog)) = New Dictionary(Of Guid, List(Of ICatalog))()
    ''' <summary>
    ''' Shared, so the context captured by the most recently constructed instance is the one every
    ''' listener uses. If it was Nothing when captured, the listener's ?.Send skips raising the
    ''' event.
    ''' </summary>
    Private Shared syncContext As SynchronizationContext
    ''' <summary>
    ''' Background listener on the named event; ResetAndLoad starts a new one only when none exists
    ''' or the previous one has completed or faulted.
    ''' </summary>
    Dim waitingTask As Task = Nothing
    Public Event RepositoryChanged() Implements IRepositoryProviderService.RepositoryChanged
    Private v3Mode As Boolean
    ''' <summary>
    ''' Checked by the listener loop after each wake-up; once True, the loop exits on its next pass.
    ''' </summary>
    Private Property _serviceStopped As Boolean = False
    ''' <summary>
    ''' Cached resolved path; an empty or whitespace value means it has not been resolved yet, and
    ''' LocalModelRepoPath fills it on its next read.
    ''' </summary>
    Private _localModelRepoPath As String = ""

    ''' <summary>
    ''' Clears the cached path so the next read of LocalModelRepoPath resolves to the assets folder
    ''' under VttAppDataPath. The constructor has already loaded, so ResetAndLoad must run again for
    ''' this to affect the loaded repositories.
    ''' </summary>
    Public Sub SetV3Mode()
        _localModelRepoPath = ""
        v3Mode = True
    End Sub

    Public Sub StopService() Implements IRepositoryProviderService.StopService
        ' The flag is set before signalling, so the woken loop sees it, skips raising the event
        ' because the signal is its own, and leaves its While loop.
        _serviceStopped = True
        RaiseRepositoryChanged()
    End Sub

    Public ReadOnly Property LocalModelRepoPath As String
        Get
            ' Resolves only while the cache is empty; afterwards the cached value is returned even
            ' after PublicSettingsProperty.Reset in ResetAndLoad.
            If String.IsNullOrWhiteSpace(_localModelRepoPath) Then
                Dim path As String
                If v3Mode Then
                    path = System.IO.Path.Combine(PublicSettingsProperty.Settings.VttAppDataPath, "assets\")
                Else
                    path = PublicSettingsProperty.Settings.LocalModelRepoPath
                End If
                ' A sibling folder with the suffix BETA is preferred when it exists: a base of
                ' C:\models\ is trimmed to C:\models and checked as C:\modelsBETA.
                Dim betaPath = path.TrimEnd("\"c) & "BETA"
                If System.IO.Directory.Exists(betaPath) Then
                    _localModelRepoPath = betaPath
                Else
                    _localModelRepoPath = path
                End If
            End If
            Return _localModelRepoPath
        End Get
    End Property

    Public Sub New()
        ' Captured on the constructing thread so the listener task can hand RepositoryChanged back
        ' to it.
        syncContext = SynchronizationContext.Current
        ResetAndLoad()
    End Sub

    ''' <summary>
    ''' Clears all collections and settings and rebuilds them from disk; the order of the steps
    ''' below matters because later methods index Repositories.First().
    ''' </summary>
    Public Sub ResetAndLoad() Implements IRepositoryProviderService.ResetAndLoad
        _catalogs.Clear()
        Repositories.Clear()
        Masters.Clear()
        Clipboard.Clear()
        PublicSettingsProperty.Reset()
        If Not Directory.Exists(LocalModelRepoPath) Then
            ' The directory must exist before CheckRepoPath and LoadLibraries list files in it;
            ' Directory.GetFiles would throw on a missing path.
            Directory.CreateDirectory(LocalModelRepoPath)
        End If

        ' The local repository must be added first. LoadAllMasters, IsValvatoMaster and
        ' DefaultRepository rely on Repositories.First() being this repository. The result of
        ' CheckRepoPath is ignored, so the local repository is added even when no user library
        ' could be created.
        CheckRepoPath(LocalModelRepoPath)
        Repositories.Add(New Repository(LocalModelRepoPath))

        ' Empty entries are skipped, and AddRepository returns Nothing without adding anything for
        ' a base path already present, including one equal to the local path.
        For Each repoString As String In PublicSettingsProperty.Settings.ModelRepoPaths
            If String.IsNullOrEmpty(repoString) Then
                Continue For
            End If

            AddRepository(repoString)
        Next

        ' The configured repositories had their libraries loaded inside AddRepository; only the
        ' local one is loaded here, after all repositories have been added.
        LoadLibraries(Repositories.First())

        ' Opened once per process because the handle is Shared. It is manual-reset and created
        ' unsignalled, and its fixed name lets every process that opens it wake on any other's
        ' Set.
        If ipcWaitHandle Is Nothing Then ipcWaitHandle = NamedEvents.OpenOrCreate("Valvato_Vistable_Models_RepositoryChanged", False, Threading.EventResetMode.ManualReset)
        If waitingTask Is Nothing OrElse waitingTask.IsCompleted OrElse waitingTask.IsFaulted Then
            waitingTask = New Task(
                Sub()
                    ' Each pass blocks until the event is set, resets it by hand because it is
                    ' manual-reset, and then decides whether to forward the signal.
                    While Not _serviceStopped
                        ipcWaitHandle.WaitOne()
                        ipcWaitHandle.Reset()
                        ' A signal from this process sets the flag first, so it is consumed here
                        ' without raising the event locally; signals from other processes leave
                        ' the flag False.
                        If isOwnEvent Then
                            isOwnEvent = False
                        Else
                            ' Send blocks the loop until every RepositoryChanged handler has run
                            ' on the captured context.
                            syncContext?.Send(
                                Sub(state)
                                    RaiseEvent RepositoryChanged()
                                End Sub, Nothing)
                        End If
                    End While
                End Sub)
            waitingTask.Start()
        End If
    End Sub

    ''' <summary>
    ''' The local repository is always at index 0 after ResetAndLoad; AddRepository appends further
    ''' ones in the order of ModelRepoPaths.
    ''' </summary>
    Public Property Repositories As ObservableCollection(Of IRepository) = New ObservableCollection(Of IRepository) Implements IRepositoryProviderService.Repositories

    Public Property Masters As ObservableCollection(Of IMaster) = New ObservableCollection(Of IMaster) Implements IRepositoryProviderService.Masters

    Public Property Clipboard As ObservableCollection(Of IMaster) = New ObservableCollection(Of IMaster) Implements IRepositoryProviderService.Clipboard
    Private Shared ipcWaitHandle As EventWaitHandle = Nothing
    Private Shared isOwnEvent As Boolean = False
    ''' <summary>
    ''' Setting the named event wakes the listeners in all processes; the flag makes this process's
    ''' own listener skip the event while the others raise it.
    ''' </summary>
    Sub RaiseRepositoryChanged() Implements IRepositoryProviderService.RaiseRepositoryChanged
        isOwnEvent = True
        ipcWaitHandle.Set()
    End Sub

#Region "Repository Loader Methods"

    ''' <summary>
    ''' Allows one LoadMastersAsync at a time, so the check for an existing guid and the Add into
    ''' Masters cannot interleave between concurrent loads.
    ''' </summary>
    Private semaphoreSlim As New SemaphoreSlim(1, 1)
    ''' <summary>
    ''' Caches resolved 3D asset paths by layout object guid; ResetAndLoad does not clear it, and
    ''' empty results are never stored, so failed lookups are retried on each call.
    ''' </summary>
    Private filePathCache As Dictionary(Of Guid, String) = New Dictionary(Of Guid, String)()

    ''' <summary>
    ''' add given ModelRepo to Collection
    ''' </summary>
    ''' <param name="path"></param>
    ''' <returns></returns>
    Public Function AddRepository(path As String) As IRepository Implements IRepositoryProviderService.AddRepository
        ' Compared as exact strings, so C:\a and C:\a\ count as different repositories.
        If Repositories.Any(Function(r) r.BasePath = path) Then
            Return Nothing
        End If

        Dim repo As New Repository(path)

        ' The repository is added even when it is unavailable or the check below fails; in that
        ' case its libraries are not loaded here.
        Repositories.Add(repo)

        If repo.Available AndAlso CheckRepoPath(path) Then LoadLibraries(repo)

        Return repo
    End Function

    ''' <summary>
    ''' checks libaries in given path and creates model.library file if not existing
    ''' </summary>
    ''' <param name="path"></param>
    ''' <returns>True if modellibary file could be found or created False otherwise </returns>
    Public Function CheckRepoPath(path As String) As Boolean Implements IRepositoryProviderService.CheckRepoPath
        ' Returns True only when a user library already shows up in the listing, or when one was
        ' written just now and File.Exists then confirms it.
        Dim result As Boolean
        Dim repoFiles(-1) As String
        Try
            ' Access and I/O errors while listing mean the path is unusable and give False; any
            ' other exception propagates.
            repoFiles = Directory.GetFiles(path, "*.models.library.xml", SearchOption.TopDirectoryOnly)
        Catch ex As UnauthorizedAccessException
            Return False

        Catch ex As IOException
            Return False
        Catch ex As Exception
            Throw
        End Try

        If repoFiles.Count > 0 AndAlso repoFiles.Any(Function(item) System.IO.Path.GetFileName(item) = "user.models.library.xml") Then
            Return True
        End If

        Dim filePath = System.IO.Path.Combine(path, "user.models.library.xml")

        If Not System.IO.File.Exists(filePath) Then
            Dim l As New Library(System.IO.Path.Combine(path, "user.models.library.xml"))
            Try
                l.Serialize(filePath)
            Catch ex As IOException
                Return False
            Catch ex As UnauthorizedAccessException
                Return False
            Catch ex As Exception
                Throw
            End Try

            ' The result comes from checking the disk after the write, not from whether Serialize
            ' returned normally.
            result = System.IO.File.Exists(filePath)
        Else
            result = False
        End If

        Return result
    End Function

    ''' <summary>
    ''' deletes and readd specific ModelRepo to collection
    ''' </summary>
    ''' <param name="repo"></param>
    Public Sub RefreshRepository(repo As IRepository) Implements IRepositoryProviderService.RefreshRepository
        ' The index is read before removal because AddRepository appends; for example, a
        ' repository at index 2 of 4 is re-added at index 3 and then moved back to 2.
        Dim index As Integer = Repositories.IndexOf(repo)
        ' Removing the entry first is needed, or AddRepository would find the same BasePath and
        ' return Nothing.
        Repositories.Remove(repo)
        Dim newRepo As IRepository = AddRepository(repo.BasePath)
        ' If the repository was not in the list, the index is -1 and the fresh one stays at the
        ' end.
        If index >= 0 AndAlso newRepo IsNot Nothing Then
            Repositories.Move(Repositories.IndexOf(newRepo), index)
        End If
        If newRepo.Available Then
            RaiseRepositoryChanged()
        End If

    End Sub

#End Region

#Region "Masterloader Methods"
    ''' <summary>
    ''' Reuses the guid's existing list, appends the catalog only if the list does not already
    ''' contain it, and stores the list back under the same key.
    ''' </summary>
    Private Sub LinkMasterToCatalog(masterGuid As Guid, catalog as Catalog)
        Dim masterCatalogs As List(Of ICatalog) = New List(Of ICatalog)()
        If _catalogs.ContainsKey(masterGuid) Then
            masterCatalogs = _catalogs(masterGuid)
        End If

        If Not masterCatalogs.Contains(catalog) Then
            masterCatalogs.Add(catalog)
        End If

        If _catalogs.ContainsKey(masterGuid) Then
            _catalogs.Remove(masterGuid)
        End If

        _catalogs.Add(masterGuid, masterCatalogs)
    End Sub
    ''' <summary>
    ''' Load all(Valvato and User) masters and fill catalog reference
    ''' </summary>
    ''' <returns>LoadAllmasterParts: check performance of loading a set of masters</returns>
    Public Function LoadAllMasters() As Tuple(Of Long, Long) Implements IRepositoryProviderService.LoadAllMasters
        ' Returns the milliseconds spent on the stored local masters plus the local catalog links,
        ' and on the repository scan, as a tuple in that order.
        Dim part1Milliseconds As Long
        Dim part2Milliseconds As Long
        Dim loadStopwatch = New Stopwatch

        loadStopwatch.Start()

        Dim storedMasters As Object
        Try
            ' masters.xml is read as a MasterCollection first. If that fails to deserialize,
            ' it is read as a LayoutDTO and its objects are used. storedMasters is Object, so
            ' the calls below are late-bound.
            storedMasters = DataStorage(Of MasterCollection).Load(Path.Combine(LocalModelRepoPath, "masters.xml"))
        Catch ex As SerializationException
            storedMasters = New LayoutDTO(Path.Combine(LocalModelRepoPath, "masters.xml"))
            storedMasters.Load()
            storedMasters = storedMasters.objects
        End Try

        '21.03.2016 - if there is no import to a library, all masters are already loaded
        '             prevents double adding of masters
        For Each ma In storedMasters
            ' The guid is converted with CType because ma is late-bound; masters already in
            ' Masters are skipped, so repeat calls add nothing twice.
            If Masters.Any(Function(m) m.Guid = CType(ma.Guid, Guid)) Then
                Continue For
            End If
            Masters.Add(ma)

            ' Each stored master's BasePath is set to the folder named by its guid in the local
            ' repository; the DirectCast fails for any item that is not a Master.
            Dim masterPath = Path.Combine(LocalModelRepoPath, ma.Guid.ToString())
            DirectCast(ma, Master).BasePath = masterPath
        Next

        'masters are only valvato
        For Each [lib] In Repositories.First().Libraries
            For Each cat In [lib].GetAllCatalogs()
                For Each guid In cat.GetAllMasterGuids()
                    LinkMasterToCatalog(guid, cat)
                Next
            Next
        Next

        loadStopwatch.Stop()
        part1Milliseconds = loadStopwatch.ElapsedMilliseconds

        Console.WriteLine("load all masters part1 : " & part1Milliseconds)

        loadStopwatch.Restart()
        ' OrderByDescending on a Boolean puts network repositories first, so when several
        ' repositories hold the same guid, the network copy is loaded and the rest are skipped.
        For Each repo In Repositories.OrderByDescending(Function(r) r.IsNetwork())
            For Each [lib] In repo.Libraries
                For Each cat In [lib].GetAllCatalogs()
                    For Each guid In cat.GetAllMasterGuids() 'References

                        ' Already loaded masters are skipped before linking, so a later catalog
                        ' listing the same guid does not get a _catalogs link from this loop.
                        If Masters.Any(Function(m) m.Guid = guid) Then
                            Continue For
                        End If

                        Dim ma As IMaster = Nothing

                        Try
                            ' Reads libraryBase\guid\master.xml; any deserialize failure is
                            ' swallowed and that guid is left out of Masters.
                            ma = Master.Deserialize(Path.Combine(Path.Combine(cat.Library.BasePath, guid.ToString), "master.xml"))
                        Catch e As Exception

                        End Try

                        If ma Is Nothing Then
                            Continue For
                        End If

                        Masters.Add(ma)
                        LinkMasterToCatalog(ma.Guid, cat)
                    Next
                Next
            Next
        Next

        loadStopwatch.Stop()
        part2Milliseconds = loadStopwatch.ElapsedMilliseconds
        Console.WriteLine("load all masters part2 : " & part2Milliseconds)

        Return Tuple.Create(part1Milliseconds, part2Milliseconds)
    End Function

    ''' <summary>
    ''' Load asynchronously all masters from a given library and fill catalog reference
    ''' </summary>
    ''' <param name="library"></param>
    Public Sub LoadMastersAsync(library As ILibrary) Implements IRepositoryProviderService.LoadMastersAsync
        ' Each catalog load is started without being awaited, so this returns before loading
        ' finishes; the semaphore makes the catalog loads run one after another.
        For Each cat In library.GetAllCatalogs()
            LoadMastersAsync(cat)
        Next
    End Sub

    Public Function GetMaster(vlo As IPhysicalLayoutObject) As IMaster Implements IRepositoryProviderService.GetMaster
        ' An empty Masters triggers one full load; if that still finds none, Nothing is returned
        ' instead of matching against an empty list.
        If Masters.Count = 0 Then
            LoadAllMasters()

            If Masters.Count = 0 Then
                Return Nothing
            End If
        End If

        ' Objects without a master id are mapped by their VistableType string; only the four
        ' listed values give a result.
        If vlo.MasterId = Guid.Empty Then
            Select Case vlo.VistableType
                Case "Unbekannt"
                    ' Picks the first file with a non-blank path, an extension equal to .WRL in
                    ' exactly that case, and Layer1Data type; with no match fa is Nothing, and the
                    ' helper returns Nothing.
                    Dim fa As IFileAsset = vlo.Files().Where(Function(f) f.Path.Trim().Length > 0 AndAlso f.FileExtension = ".WRL" AndAlso f.Type = FileAssetTypes.Layer1Data).FirstOrDefault()
                    Return GetMasterFromWrlFileAsset(fa)
                Case "Flaeche"
                    Return Masters.Where(Function(m) m.Guid = SpecialMasterGuids.AreaSmall).FirstOrDefault()
                Case "Kreis"
                    Return Masters.Where(Function(m) m.Guid = SpecialMasterGuids.CircleSmall).FirstOrDefault()
                Case "Polygon"
                    Return Masters.Where(Function(m) m.Guid = SpecialMasterGuids.Polygon).FirstOrDefault()
                Case Else
                    Return Nothing
            End Select
        End If

        ' With a master id set, the result is the first master with that guid, or Nothing when
        ' none is loaded.
        Return Masters.Where(Function(m) m.Guid = vlo.MasterId).FirstOrDefault()

    End Function

    ''' <summary>
    ''' returns valvato Repo or first repo in list
    ''' </summary>
    ''' <returns></returns>
    Public Function DefaultRepository() As IRepository Implements IRepositoryProviderService.DefaultRepository
        ' With two configured paths and three repositories, index 1 is returned, which is the
        ' first configured repository added after the local one; with none configured, the local
        ' one is returned.
        If PublicSettingsProperty.Settings.ModelRepoPaths.Count = 0 OrElse Repositories.Count < 2 Then
            Return Repositories.First
        Else
            Return Repositories(1)
        End If
    End Function

    ''' <summary>
    ''' create a new catalog in first suitable library
    ''' </summary>
    ''' <param name="name"></param>
    ''' <returns></returns>
    Public Function CreateCatalog(name As String) As ICatalog
        ' Uses the user library of DefaultRepository; returns Nothing when that repository has
        ' none. Nothing is serialized here.
        Dim [lib] = DefaultRepository().Libraries.Where(Function(l) l.FileName = "user.models.library.xml").FirstOrDefault()

        If [lib] Is Nothing Then Return Nothing

        Return New Catalog([lib], name)
    End Function

    ''' <summary>
    ''' returns catalog object relates to given id
    ''' </summary>
    ''' <param name="catalogId"></param>
    ''' <returns></returns>
    Public Function GetCatalog(catalogId As Guid) As ICatalog Implements IRepositoryProviderService.GetCatalog
        ' Searches each library's Catalogs collection in repository order and returns the first id
        ' match, or Nothing.
        For Each repo In Repositories
            For Each library In repo.Libraries
                For Each catalog In library.Catalogs
                    If catalog.Id = catalogId Then
                        Return catalog
                    End If
                Next
            Next
        Next

        Return Nothing
    End Function

    Public Function GetCatalogs(value As IMaster) As List(Of ICatalog) Implements IRepositoryProviderService.GetCatalogs
        ' Returns the stored list itself, so changes a caller makes to it also change the map;
        ' Nothing means the master was never linked.
        If _catalogs.ContainsKey(value.Guid) Then
            Return _catalogs(value.Guid)
        Else
            Return Nothing
        End If
    End Function
    ''' <summary>
    ''' Get Layout from Master
    ''' </summary>
    ''' <param name="value">Master</param>
    ''' <returns>Layout xml</returns>
    Public Function GetLayoutString(value As IMaster) As String Implements IRepositoryProviderService.GetLayoutString
        ' Uses the first LayoutObjectLayerData asset whose zip file exists under the master's
        ' BasePath and reads the layout entry from it; Nothing when none exists.
        For Each f In DirectCast(value, IFileAssetType).Files()
            If f.Type = FileAssetTypes.LayoutObjectLayerData Then
                Dim zipFilePath As String = Path.Combine(value.BasePath, f.Path)
                If System.IO.File.Exists(zipFilePath) Then
                    Return Zip.ReadContent(zipFilePath, "LayoutData.v1.xml")
                End If
            End If
        Next

        Return Nothing
    End Function
    ''' <summary>
    ''' Returns all catalogs of user Libraries
    ''' </summary>
    ''' <returns></returns>
    Public Function GetWritableCatalogs() As List(Of ICatalog) Implements IRepositoryProviderService.GetWritableCatalogs
        Dim wCatalogs As List(Of ICatalog) = New List(Of ICatalog)()
        For Each repo As IRepository In Repositories
            For Each [lib] As ILibrary In repo.Libraries
                For Each cat As ICatalog In [lib].Catalogs
                    ' Catalogs are writable here when their Author differs from the one fixed
                    ' author string; Contains keeps a catalog listed once even if reached twice.
                    If cat.Author <> "valvato GmbH" AndAlso Not wCatalogs.Contains(cat) Then
                        wCatalogs.Add(cat)
                    End If
                Next
            Next
        Next

        Return wCatalogs
    End Function

    ''' <summary>
    ''' get asset path from given layout objects
    ''' </summary>
    ''' <param name="lo"></param>
    ''' <returns></returns>
    Public Function Get3DAssetFilePath(lo As IPhysicalLayoutObject) As String Implements IRepositoryProviderService.Get3DAssetFilePath
        ' Keyed by the layout object's own guid, not its master id, so objects sharing a master
        ' each get their own cache entry.
        If filePathCache.ContainsKey(lo.Guid) Then
            Return filePathCache(lo.Guid)
        Else
            Dim file3dAssetPath As String = ""
            Try
                file3dAssetPath = FileAsset.GetAsset(lo, FileAssetTypes.Layer2Data).Path
                ' The relative path is masterId\assetPath; it is checked first under the local
                ' repository, then under each configured repository path in order.
                Dim file3dAsset As String = Path.Combine(lo.MasterId.ToString(), file3dAssetPath)
                If System.IO.File.Exists(Path.Combine(LocalModelRepoPath, file3dAsset)) Then
                    filePathCache.Add(lo.Guid, Path.Combine(LocalModelRepoPath, file3dAsset))
                    Return Path.Combine(LocalModelRepoPath, file3dAsset)
                Else

                    For Each mPath As String In PublicSettingsProperty.Settings.ModelRepoPaths
                        Dim filePath As String = Path.Combine(mPath, file3dAsset)
                        If System.IO.File.Exists(filePath) Then
                            filePathCache.Add(lo.Guid, filePath)
                            Return filePath
                        End If
                    Next
                End If


            Catch ex As Exception
                ' Any failure while resolving the Layer2Data asset falls through to the Wavefront
                ' lookup instead of propagating.
                Return Get3DAssetFilePathFallback(lo)
            End Try
            ' Reached when no repository holds the file; the fallback result, possibly empty, is
            ' returned.
            Return Get3DAssetFilePathFallback(lo)
        End If
    End Function

    Private Function Get3DAssetFilePathFallback(lo As IPhysicalLayoutObject) As String
        Dim file3dAssetPath as string= ""
        ' Here the extension comparison ignores case, unlike the .WRL filter in GetMaster.
        Dim wrlFileAsset = lo.Files.FirstOrDefault(Function(fa) fa.FileExtension.ToUpper = ".WRL")
        If wrlFileAsset IsNot Nothing
            file3dAssetPath = wrlFileAsset.Path
            ' For example, parts\chair.wrl becomes parts\chair.obj, looked up under WavefrontPath
            ' and then under VttAppDataPath\lib\WaveFrontObject.
            file3dAssetPath = Path.ChangeExtension(file3dAssetPath, ".obj")
            Dim assetPath = Path.Combine(PublicSettingsProperty.Settings.WavefrontPath, file3dAssetPath)
            If System.IO.File.Exists(assetPath) Then
                filePathCache.Add(lo.Guid, assetPath)
                Return assetPath
            End If

            assetPath = Path.Combine(PublicSettingsProperty.Settings.VttAppDataPath, "lib", "WaveFrontObject", file3dAssetPath)
            If System.IO.File.Exists(assetPath) Then
                filePathCache.Add(lo.Guid, assetPath)
                Return assetPath
            End If
        End If
        ' An empty string means no 3D asset was found; it is not cached.
        Return ""
    End Function

    ''' <summary>
    ''' Guids of every master in one named library of the local repository, built on first use and
    ''' not rebuilt by ResetAndLoad.
    ''' </summary>
    Private valvatoGuids As List(Of Guid) = Nothing

    Public Function IsValvatoMaster(masterId As Guid) As Boolean Implements IRepositoryProviderService.IsValvatoMaster
        If valvatoGuids Is Nothing Then
            Dim library = Repositories.First().libraries.Where(Function(l) l.FileName = "valvato.models.library.xml").FirstOrDefault()
            ' Leaves the list Nothing, so a later call tries the lookup again once the library is
            ' present.
            If library Is Nothing
                Return False
            End If
            valvatoGuids = New List(Of Guid)()
            For Each cat In library.GetAllCatalogs()
                valvatoGuids.AddRange(cat.GetAllMasterGuids())
            Next
        End If

        ' Linear scan over the list; the same guid listed in several catalogs appears several
        ' times, which does not change the result.
        Return valvatoGuids.Any(Function(item) item = masterId)
    End Function
    Public Function IsValvatoMaster(m As Master) As Boolean Implements IRepositoryProviderService.IsValvatoMaster
        Return IsValvatoMaster(m.Guid)
    End Function
#End Region

    ''' <summary>
    ''' Get Master from former VRML asset
    ''' </summary>
    ''' <param name="formerVrmlFileAsset">VML - File</param>
    ''' <returns>Master</returns>
    ''' <remarks>used to retrieve master from Stencil (conversion vlo --> Master wihout masterdoc)</remarks>
    Private Function GetMasterFromWrlFileAsset(formerVrmlFileAsset As IFileAsset) As IMaster
        If formerVrmlFileAsset Is Nothing Then
            Return Nothing
        Else
            ' Matches on file name without extension, ignoring case, against every file of every
            ' master; for example, Chair.WRL matches chair.obj, and the first such master in
            ' Masters wins.
            Dim wrlBaseName = Path.GetFileNameWithoutExtension(formerVrmlFileAsset.Path).ToLower()
            For i As Integer = 0 To Masters.Count - 1
                For Each fa As IFileAsset In DirectCast(Masters(i), IFileAssetType).Files()
                    If Path.GetFileNameWithoutExtension(fa.Path).ToLower() = wrlBaseName Then
                        Return Masters(i)
                    End If
                Next
            Next

        End If
        Return Nothing
    End Function
    ''' <summary>
    ''' collect and deserialize each user and valvato Library in given path
    ''' stores catalogs into repo.libraries
    ''' </summary>
    ''' <param name="repo"></param>
    Private Sub LoadLibraries(repo As IRepository)
        ' Replaces the collection, then adds only the two library file names listed below; any
        ' other *.models.library.xml in the folder is ignored.
        repo.Libraries = New ObservableCollection(Of ILibrary)()
        ' Throws if BasePath does not exist; callers create the local folder first and only call
        ' this for other repositories after CheckRepoPath succeeds.
        Dim filePaths As String() = Directory.GetFiles(repo.BasePath, "*.models.library.xml", SearchOption.TopDirectoryOnly)
        For Each filePath As String In filePaths

            Select Case Path.GetFileName(filePath)
                Case "valvato.models.library.xml", "user.models.library.xml"
                    If repo.Libraries.Any(Function(l) l.FilePath = filePath) Then
                        Continue For
                    End If

                    Dim [lib] As ILibrary = Nothing
                    Try
                        [lib] = Library.Deserialize(filePath, repo)
                    Catch ex As IOException
                        ' An I/O error is shown to the user and that library is skipped; any other
                        ' exception leaves LoadLibraries with the collection partly filled.
                        MsgBox(ex.ToString())
                    Catch ex As Exception
                        Throw
                    End Try

                    If [lib] IsNot Nothing Then
                        ' Each catalog's Parent is set to its library before the library becomes
                        ' visible in the repository.
                        [lib].GetAllCatalogs().ForEach(Sub(c) c.Parent = [lib])
                        repo.Libraries.Add([lib])
                    End If

            End Select

        Next
    End Sub

    Public Async Function ExportVtcAsync(catalog As Catalog, outputFilePath As String) As Task(Of Boolean) Implements IRepositoryProviderService.ExportVtcAsync
        Try
            ' Collects the loaded masters whose guids the catalog lists; guids not in Masters are
            ' not exported.
            Dim mastersToExport As List(Of IMaster) = Masters.Where(Function(m) catalog.GetAllMasterGuids().Contains(m.Guid)).ToList()
            Dim files As List(Of String) = Await CollectFiles(mastersToExport)
            Dim basePaths As New List(Of String)()
            ' basePaths runs parallel to files by index, so each master file is stored relative to
            ' the catalog's library folder.
            For Each f In files
                basePaths.Add(catalog.Library.BasePath)
            Next
            ' The temporary library uses the user library file name, which is the entry
            ' ImportVtcAsync looks for.
            Dim libraryFilePath As String = Path.Combine(Path.GetTempPath(), "user.models.library.xml")
            With New Library(libraryFilePath)
                .Catalogs.Add(catalog)
                .Serialize()
            End With
            files.Add(libraryFilePath)
            basePaths.Add(Path.GetTempPath())
            Zip.ZipFiles(files, Path.GetFileName(outputFilePath), Path.GetDirectoryName(outputFilePath), basePaths)
        Catch ex As Exception
            Call New LoggingService().WriteToLogFile("VTC Export failed. - " & ex.ToString(), "RepositoryProviderService.ExportVTC")
            Return False
        End Try
        ' Success means the archive exists after zipping; exceptions are logged and give False.
        Return System.IO.File.Exists(outputFilePath)
    End Function

    Public Async Function ExportVtmAsync(master As Master, outputFilePath As String) As Task(Of Boolean) Implements IRepositoryProviderService.ExportVtmAsync
        Try
            Dim mastersToExport As New List(Of IMaster)()
            mastersToExport.Add(master)
            Dim files As List(Of String) = Await CollectFiles(mastersToExport)
            ' The base is the master folder's parent, so entries keep the guid folder; a master at
            ' lib\guid gives entries such as guid\master.xml.
            Dim basePath As String = New DirectoryInfo(Path.GetDirectoryName(master.BasePath)).FullName
            Dim basePaths As New List(Of String)()
            For Each f In files
                basePaths.Add(basePath)
            Next
            Dim libraryFilePath As String = Path.Combine(Path.GetTempPath(), SingleMasterLibraryFileName)
            Dim tempLibrary As New Library(libraryFilePath)
            ' A one-master catalog is serialized under SingleMasterLibraryFileName so
            ' ImportVtmAsync can tell a VTM archive from a legacy one.
            Dim tempCatalog As New Catalog(tempLibrary, "temporary", "valvato GmbH")
            tempCatalog.Masters.Add(master.Guid)
            tempLibrary.Catalogs.Add(tempCatalog)
            tempLibrary.Serialize()
            files.Add(libraryFilePath)
            basePaths.Add(Path.GetTempPath())
            Zip.ZipFiles(files, Path.GetFileName(outputFilePath), Path.GetDirectoryName(outputFilePath), basePaths)
        Catch ex As Exception
            Call New LoggingService().WriteToLogFile("VTM Export failed. - " & ex.ToString(), "RepositoryProviderService.ExportVTM")
            Return False
        End Try
        Return System.IO.File.Exists(outputFilePath)
    End Function

    Public Async Function ImportVtmAsync(file As String, catalog As ICatalog) As Task(Of Boolean) Implements IRepositoryProviderService.ImportVtmAsync
        Try
            ' Archives without this library entry go down the legacy conversion path.
            Dim entry As String = Zip.ContentList(file).Where(Function(item) item.Contains(SingleMasterLibraryFileName)).FirstOrDefault()
            If entry IsNot Nothing Then
                Dim tempFile As String = Path.GetTempFileName()
                Zip.DecompressOneEntry(file, Path.GetDirectoryName(tempFile), entry, Path.GetFileName(tempFile))
                ' Only the library entry is extracted to a temp file so the imported master guid
                ' can be read before unpacking into the target library.
                Dim importedLibrary As ILibrary = Library.Deserialize(tempFile, Nothing)
                ' An archive whose first catalog is empty throws here; the exception is logged and
                ' the import returns False.
                Dim masterGuid As Guid = importedLibrary.Catalogs.First().Masters.First()
                Zip.DecompressFile(file, catalog.Library.BasePath, SingleMasterLibraryFileName)
                If Not catalog.GetAllMasterGuids().Contains(masterGuid) Then
                    catalog.Masters.Add(masterGuid)
                    catalog.Library.Serialize()
                End If
                Dim existingMaster As IMaster = Masters.Where(Function(m) m.Guid = masterGuid).FirstOrDefault()
                If existingMaster IsNot Nothing Then
                    ' The old instance is dropped so LoadMastersAsync, which skips guids already
                    ' in Masters, reloads it from the files just unpacked.
                    Masters.Remove(existingMaster)
                End If
                Await LoadMastersAsync(catalog)
            Else
                If Await ImportLegacyVTC(file, catalog.Library, New CancellationTokenSource()) Then
                    ' After conversion the library file is read again from disk, and the guid is
                    ' taken from the first master of its last catalog.
                    Dim lastCatalog As ICatalog = Library.Deserialize(catalog.Library.FilePath, Nothing).Catalogs.Last()
                    Dim masterGuid As Guid = lastCatalog.Masters.First()
                    If Not catalog.GetAllMasterGuids().Contains(masterGuid) Then
                        catalog.Masters.Add(masterGuid)
                    End If
                    catalog.Library.Serialize()
                    Dim existingMaster As IMaster = Masters.Where(Function(m) m.Guid = masterGuid).FirstOrDefault()
                    If existingMaster IsNot Nothing Then
                        Masters.Remove(existingMaster)
                    End If
                    Await LoadMastersAsync(catalog)
                Else
                    Return False
                End If
            End If
            Return True
        Catch ex As Exception
            Call New LoggingService().WriteToLogFile("VTM Import failed. - " & ex.ToString(), "RepositoryProviderService.ImportVTM")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Returns a nullable Boolean, but every path in this method gives True or False.
    ''' </summary>
    Public Async Function ImportVtcAsync(file As String, targetLibrary As ILibrary) As Task(Of Boolean?) Implements IRepositoryProviderService.ImportVtcAsync
        Try
            Dim entry As String = Zip.ContentList(file).Where(Function(item) item.Contains("user.models.library.xml")).FirstOrDefault()
            If entry IsNot Nothing Then
                Dim tempFile As String = Path.GetTempFileName()
                Zip.DecompressOneEntry(file, Path.GetDirectoryName(tempFile), entry, Path.GetFileName(tempFile))
                Dim importedCatalog As ICatalog = Library.Deserialize(tempFile, Nothing).Catalogs.First()
                ' The imported catalog's id is replaced before it is added to the target library
                ' and serialized.
                importedCatalog.OverrideId()
                Zip.DecompressFile(file, targetLibrary.BasePath, "user.models.library.xml")
                targetLibrary.Catalogs.Add(importedCatalog)
                importedCatalog.Library = targetLibrary
                targetLibrary.Serialize()
                For Each masterGuid In importedCatalog.GetAllMasterGuids()
                    Dim existingMaster As IMaster = Masters.Where(Function(m) m.Guid = masterGuid).FirstOrDefault()
                    ' Each imported guid is dropped from Masters so the following load reads the
                    ' unpacked files rather than keeping stale instances.
                    If existingMaster IsNot Nothing Then
                        Masters.Remove(existingMaster)
                    End If
                Next
                Await LoadMastersAsync(importedCatalog)
                Return True
            Else
                If Await ImportLegacyVTC(file, targetLibrary, New CancellationTokenSource()) Then
                    ' Raised directly on the current thread, not through the named event, so other
                    ' processes are not signalled by this path.
                    RaiseEvent RepositoryChanged()
                    Return True
                End If
                Return False
            End If
        Catch ex As Exception
            Call New LoggingService().WriteToLogFile("VTC Import failed. - " & ex.ToString(), "RepositoryProviderService.ImportVTC")
            Return False
        End Try
    End Function

    Public Async Function ImportLegacyVTC(file As String, targetLibrary As ILibrary, cancellationTokenSource As CancellationTokenSource) As Task(Of Boolean)
        Try
            ' A new guid-named folder per import keeps concurrent or repeated imports apart; it is
            ' deleted first only if it already exists.
            Dim tempFolder As String = Path.Combine(Path.GetTempPath(), "visTABLEtouch", "ObjectManager\impStencil", Valvato.Core.Strings.NewGuid())
            If Directory.Exists(tempFolder) Then
                Directory.Delete(tempFolder, True)
            End If
            Directory.CreateDirectory(tempFolder)
            Zip.DecompressFile(file, tempFolder, "")
            ' Stencils found below the top level are moved up, because the top-level file listing
            ' below decides whether any conversion runs.
            Dim nestedStencils As IEnumerable(Of String) = Directory.GetFiles(tempFolder, "*.vss", SearchOption.AllDirectories).Except(Directory.GetFiles(tempFolder, "*.vss", SearchOption.TopDirectoryOnly))
            For Each stencil As String In nestedStencils
                ' File.Move throws when a stencil of the same name already exists at the top
                ' level; that ends the import through the catch with False.
                System.IO.File.Move(stencil, Path.Combine(tempFolder, Path.GetFileName(stencil)))
            Next
            If Directory.GetFiles(tempFolder, "*.vss", SearchOption.TopDirectoryOnly).Count() > 0 Then
                Dim exePath As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Valvato.Vistable.ConvertToObj.exe")
                If Not System.IO.File.Exists(exePath) Then
                    Return False
                End If
                ' The first converter runs on a pool thread with the caller's token source; the
                ' second only runs if the first reports success.
                If Await Task.Run(Function() ProcessUtils.StartCancellableProcess(exePath, String.Format("-source ""{0}""", tempFolder), cancellationTokenSource)) Then
                    exePath = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Valvato.Vistable.Models.CustomVisioAssetConverter.exe")
                    If Not System.IO.File.Exists(exePath) Then
                        Return False
                    End If
                    ' The second converter gets its own token source, so cancelling the caller's
                    ' source does not affect it.
                    If Await Task.Run(Function() ProcessUtils.StartCancellableProcess(exePath, String.Format("-source ""{0}"" -output ""{1}""", tempFolder, targetLibrary.BasePath), New CancellationTokenSource())) Then
                        Return True
                    End If
                    Return False
                End If
                Return False
            End If
            ' An archive with no stencils at all gives False.
            Return False
        Catch ex As Exception
            ' Only the exception message is logged here, not the full exception text.
            Call New LoggingService().WriteToLogFile("Legacy VTC Import failed. - " & ex.Message, "RepositoryProviderService.ImportLegacyVTC")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Gathers every file below each master's folder and, for module masters, the folders of the
    ''' masters their layout uses.
    ''' </summary>
    Private Async Function CollectFiles(mastersToExport As List(Of IMaster)) As Task(Of List(Of String))
        Dim files As New List(Of String)()
        For Each masterToExport As IMaster In mastersToExport
            files.AddRange(Directory.GetFiles(masterToExport.BasePath, "*", SearchOption.AllDirectories).ToList())
            ' For "modul" masters, the masters placed in its layout are added too, except
            ' those IsValvatoMaster reports. Layout parse errors are logged and collection
            ' continues.
            If masterToExport.VistableType = "modul" Then
                ' Reads the layout entry from the module's LayoutObjectLayerData zip; the layout
                ' object is created with an empty path because it is loaded from the string.
                Dim layoutString As String = Zip.ReadContent(Path.Combine(masterToExport.BasePath, FileAsset.GetAsset(masterToExport, FileAssetTypes.LayoutObjectLayerData).Path), "LayoutData.v1.xml")
                Dim layout As New LayoutDTO("")
                Dim errorMessage As String = ""
                layout.LoadFromString(layoutString, errorMessage)
                If Not String.IsNullOrWhiteSpace(errorMessage) Then
                    Call New LoggingService().WriteToLogFile("Collect files of module failed. - " & errorMessage, "RepositoryProviderService.CollectFiles")
                End If
                ' Distinct master ids of all physical objects placed in the module's layout.
                Dim masterIds As IEnumerable(Of Guid) = layout.Objects.OfType(Of IPhysicalLayoutObject)().Select(Function(po) po.MasterId).Distinct()
                ' Lazy sequence, so IsValvatoMaster runs again on each enumeration below.
                masterIds = masterIds.Where(Function(id) Not IsValvatoMaster(id))
                For Each masterId As Guid In masterIds
                    ' Each referenced master is loaded so it is present in Masters for the filter
                    ' below; ids that cannot be loaded are skipped there.
                    Await LoadSingleMasterAsync(masterId)
                Next
                ' Only masters found in Masters contribute files; referenced ids that never loaded
                ' add nothing.
                For Each moduleMaster As IMaster In Masters.Where(Function(m) masterIds.Contains(m.Guid))
                    files.AddRange(Directory.GetFiles(DirectCast(moduleMaster, Master).BasePath, "*", SearchOption.AllDirectories).ToList())
                Next
            End If
        Next
        ' Removes exact duplicate paths, for example when several modules reference the same
        ' master.
        files = files.Distinct().ToList()
        files = files.Where(Function(i)
                                Dim fileName As String = Path.GetFileName(i)
                                ' Files named by DataObjectSerializer.VisioAssetFileName for the
                                ' arguments 16 and 14 are left out of every export.
                                Return fileName <> DataObjectSerializer.VisioAssetFileName(16) AndAlso fileName <> DataObjectSerializer.VisioAssetFileName(14)
                            End Function).ToList()
        Return files
    End Function

    Public Async Function LoadSingleMasterAsync(id As Guid) As Task(Of IMaster) Implements IRepositoryProviderService.LoadSingleMasterAsync
        ' Returns the loaded instance when present; otherwise every library of every repository is
        ' tried in order and the first successful load wins.
        Dim ma As IMaster = Masters.Where(Function(m) m.Guid = id).FirstOrDefault()
        If ma IsNot Nothing Then
            Return ma
        End If
        For Each repo As IRepository In Repositories
            For Each [lib] As ILibrary In repo.Libraries
                ma = Await LoadMasterAsync(Path.Combine([lib].BasePath, id.ToString()))
                If ma IsNot Nothing Then
                    Exit For
                End If
            Next
            If ma IsNot Nothing Then
                Exit For
            End If
        Next
        If ma IsNot Nothing Then
            ' The newly loaded master is added to Masters but is not linked to any catalog.
            Masters.Add(ma)
        End If
        Return ma
    End Function

    ''' <summary>
    ''' Returns masters in the catalog's guid order, both newly loaded and already present; guids
    ''' that fail to load are left out, and only new ones are linked to the catalog.
    ''' </summary>
    Public Async Function LoadMastersAsync(catalog As ICatalog) As Task(Of List(Of IMaster)) Implements IRepositoryProviderService.LoadMastersAsync
        Dim loadedMasters As New List(Of IMaster)()
        Await semaphoreSlim.WaitAsync()
        Try
            For Each masterGuid As Guid In catalog.GetAllMasterGuids()
                If Not Masters.Any(Function(m) m.Guid = masterGuid) Then
                    Dim ma As IMaster = Await LoadMasterAsync(Path.Combine(catalog.Library.BasePath, masterGuid.ToString()))
                    If ma IsNot Nothing Then
                        Masters.Add(ma)
                        loadedMasters.Add(ma)
                        LinkMasterToCatalog(ma.Guid, catalog)
                    End If
                Else
                    ' An already loaded master is returned as it is, without linking it to this
                    ' catalog again.
                    loadedMasters.Add(Masters.Where(Function(m) m.Guid = masterGuid).FirstOrDefault())
                End If
            Next
        Finally
            semaphoreSlim.Release()
        End Try
        Return loadedMasters
    End Function

    ''' <summary>
    ''' Gathers local master folders that no loaded catalog accounts for into a new library on the
    ''' desktop, grouped into catalogs by each master's last tag.
    ''' </summary>
    Public Async Sub LoadLostMasters()
        LoadAllMasters()
        Dim directories As String() = Directory.GetDirectories(LocalModelRepoPath)
        Dim lostRepository As New Repository(Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory) & "\")
        Dim lostLibrary As New Library(lostRepository)
        lostLibrary.FileName = "lost.library.xml"
        lostRepository.Libraries.Add(lostLibrary)
        For Each directoryPath As String In directories
            ' Every folder under the local repository must be named by a guid, since Guid.Parse
            ' throws for any other name.
            Dim masterGuid As Guid = Guid.Parse(Path.GetFileName(directoryPath))
            If Not Masters.Any(Function(m) m.Guid = masterGuid) Then
                Dim ma As IMaster = Await LoadSingleMasterAsync(masterGuid)
                If ma IsNot Nothing Then
                    ' The last tag names the catalog; a master with no tags throws here.
                    Dim catalogName As String = ma.Tags.Last()
                    Dim cat As ICatalog = lostLibrary.GetAllCatalogs().Where(Function(c) c.Name = catalogName).FirstOrDefault()
                    If cat Is Nothing Then
                        cat = New Catalog(lostLibrary, catalogName)
                        lostLibrary.Catalogs.Add(cat)
                    End If
                    cat.Masters.Add(ma.Guid)
                End If
            End If
        Next
        ' The desktop repository is added to Repositories without loading libraries from disk, and
        ' its library file is written afterwards.
        Repositories.Add(lostRepository)
        lostLibrary.Serialize()
    End Sub

    ''' <summary>
    ''' Runs the deserialize on a pool thread; any exception is swallowed and Nothing is returned,
    ''' so callers treat Nothing as a folder without a readable master.
    ''' </summary>
    Private Async Function LoadMasterAsync(path As String) As Task(Of IMaster)
        Dim ma As IMaster = Nothing
        Dim loadTask As Task = Task.Factory.StartNew(
            Sub()
                Try
                    ma = Master.Deserialize(System.IO.Path.Combine(path, "master.xml"))
                Catch ex As Exception
                    ma = Nothing
                End Try
            End Sub)
        loadTask.ContinueWith(
            Sub(tt)
                Throw tt.Exception
            End Sub, TaskContinuationOptions.OnlyOnFaulted)
        Await loadTask
        Return ma
    End Function
End Class
