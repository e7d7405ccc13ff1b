Imports System.Runtime.Serialization
Imports System.Threading
Imports Valvato.Vistable.visTABLEtouch.Infrastructure
Imports Valvato.Vistable.visTABLEtouch.Infrastructure.DataStorage

''' <summary>Kept data of the test's own storage service.</summary>
<DataContract>
Public Class Notes
    Inherits DataStorageBase
    ''' <summary>
    ''' Holds the text that the storage tests write, read back and compare.
    ''' </summary>
    <DataMember> Public Property Text As String
    ''' <summary>
    ''' Typed as Object so the failing-save test can put a delegate here, which makes the save fail.
    ''' </summary>
    <DataMember> Public Property Tag As Object
End Class

''' <summary>A concrete storage service, as the host program registers one.</summary>
Public Class NotesService
    Inherits AbstractStorageService(Of Notes)
    Public Sub New(manager As IStorageManager)
        MyBase.New(manager)
    End Sub
    ''' <summary>
    ''' The manager writes this service's data to this file name under its PathToTemporaryFiles, as
    ''' the first test checks.
    ''' </summary>
    Public Overrides ReadOnly Property FileName As String = "notes.xml"
    Protected Overrides Property Data As Notes
End Class

''' <summary>
''' Resolving a service throws, so every test here creates its services and registers them itself.
''' </summary>
Public Class Manager
    Inherits AbstractStorageManager
    Public Overrides Function ResolveAndRegisterStorageService(Of T)() As IStorageService
        Throw New NotSupportedException()
    End Function
End Class

Public Class InfrastructureTests

    ''' <summary>
    ''' Each test instance gets its own empty folder, so files from one test never reach another.
    ''' </summary>
    Private ReadOnly dir As String = Path.Combine(Path.GetTempPath(), "infratests_" & Guid.NewGuid().ToString("N"))

    Public Sub New()
        Directory.CreateDirectory(dir)
    End Sub

    <Fact>
    Public Sub StorageManager_SavesAndLoadsRegisteredService()
        Dim saving As New Manager With {.PathToTemporaryFiles = dir}
        Dim service As IStorageService(Of Notes) = New NotesService(saving)
        ' Registers the service with the saving manager, so Serialize on the manager includes it.
        saving.ReplaceStorageService(Of NotesService)(service, False)
        service.Data = New Notes With {.Text = "hello"}
        Assert.True(saving.Serialize())
        Assert.True(File.Exists(Path.Combine(dir, "notes.xml")))

        Dim loading As New Manager With {.PathToTemporaryFiles = dir}
        Dim registered As IStorageService(Of Notes) = New NotesService(loading)
        ' The loading manager gets its own service instance, and reading the file fills that
        ' instance's Data.
        loading.AddToStorageServices(registered)
        Assert.True(loading.Deserialize())
        Assert.Equal("hello", registered.Data.Text)

        ' a substitute registered for deserialization loads in place of the registered service
        Dim substitute As IStorageService(Of Notes) = New NotesService(loading)
        registered.Data = Nothing
        ' From now on the substitute receives the loaded data, and the registered service's
        ' cleared Data stays Nothing.
        loading.RegisterServiceForDeserialziation(Of NotesService)(substitute)
        Assert.True(loading.Deserialize())
        Assert.Equal("hello", substitute.Data.Text)
        Assert.Null(registered.Data)

        ' a missing file is reported, not thrown
        loading.PathToTemporaryFiles = Path.Combine(dir, "missing")
        Assert.False(loading.Deserialize())
        ' Each caught exception is paired with the service that failed, so the test can check
        ' which service it was.
        Assert.Same(substitute, loading.CatchedExceptions.Exceptions.Single().Item2)
        ' A service whose Data is Nothing makes the whole manager save return False.
        service.Data = Nothing
        Assert.False(saving.Serialize())
    End Sub

    <Fact>
    Public Sub StorageService_FailedSaveKeepsTheSavedFile()
        Dim manager As New Manager With {.PathToTemporaryFiles = dir}
        Dim service As IStorageService(Of Notes) = New NotesService(manager) With {.PathToTemporaryFiles = Nothing}
        Assert.True(service.Serialize(New Notes With {.Text = "hello"}))
        ' This save fails because the delegate cannot be serialized, and the file from the first
        ' save must survive it.
        Assert.False(service.Serialize(New Notes With {.Text = "lost", .Tag = New Action(AddressOf Console.WriteLine)}))
        Dim back As Notes = Nothing
        Assert.True(service.Deserialize(back))
        Assert.Equal("hello", back.Text)
    End Sub

    <Fact>
    Public Sub RecentDocument_ShowsPlaceholderThenCachedPreview()
        Dim jpg = Path.Combine(dir, "preview.jpg")
        Using bmp As New System.Drawing.Bitmap(20, 20)
            Using g = System.Drawing.Graphics.FromImage(bmp)
                g.Clear(System.Drawing.Color.Red)
            End Using
            bmp.Save(jpg, System.Drawing.Imaging.ImageFormat.Jpeg)
        End Using
        Dim vtl = Path.Combine(dir, "hall.vtl")
        ' Puts the red JPEG into a new archive under the entry name preview.jpg, where the
        ' document looks for its preview.
        Assert.True(Valvato.Core.IO.Zip.AddAndReplaceOneEntry(vtl, jpg, "preview.jpg"))

        Dim doc As New RecentDocument(vtl, "Hall")
        Assert.Equal("hall.vtl", doc.FileName)
        Assert.Equal(File.GetLastWriteTime(vtl), doc.LastChange)
        Dim changed As New ManualResetEventSlim()
        ' The cached preview arrives later and is announced through PropertyChanged, so the test
        ' waits on this event.
        AddHandler doc.PropertyChanged, Sub(s, e) If e.PropertyName = "PreviewPicturePath" Then changed.Set()

        Dim placeholder = doc.PreviewPicturePath
        Assert.Equal("dummy.png", Path.GetFileName(placeholder))
        Assert.True(File.Exists(placeholder))
        ' Waits up to 20 seconds for the preview extracted in the background.
        Assert.True(changed.Wait(20000))
        Dim cached = doc.PreviewPicturePath
        Assert.NotEqual(placeholder, cached)
        Assert.EndsWith(".jpg", cached)
        Assert.True(File.Exists(cached))
    End Sub

    <Fact>
    Public Sub ProgressIndicator_WeighsSections()
        ' Two sections weighted 1 and 3. The test expects Max to be the sum of the section sizes,
        ' 10 + 20 = 30.
        Dim p As New ProgressIndicator With {.Sections = New List(Of Integer) From {1, 3}}
        p.NextSection(10)
        p.SectionValue = 5
        Assert.Equal(1, p.Value)
        p.NextSection(20)
        Assert.Equal(30, p.Max)
        For i = 1 To 10
            p.Progress()
        Next
        Assert.Equal(19, p.Value)
        ' The test expects a value above the section size of 20 to be ignored.
        p.SectionValue = 25
        Assert.Equal(19, p.Value)
        ' The test expects -1 to move Value to the end, 30.
        p.SectionValue = -1
        Assert.Equal(30, p.Value)
        ' A third section beyond the two weights leaves Max unchanged.
        p.NextSection(100)
        Assert.Equal(30, p.Max)
    End Sub

End Class
