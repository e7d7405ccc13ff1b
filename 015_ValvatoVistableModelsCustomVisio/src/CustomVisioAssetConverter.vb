' Converts the Visio stencils (.vss) under VssPath into one folder per master under repoPath, and
' records them as catalogs in user.models.library.xml. Run sets up an invisible Visio instance and
' an Eyeshot viewport, drops stencils recognized by IsValvatoFile and empties matching catalogs.
' It then calls ProcessStencils twice, first for ordinary masters and then for module masters, and
' finally writes a statistics workbook. For ordinary masters, each stencil's masters are dropped
' on one work page, the page is exported to DWG, and ExtractBlocks splits that DWG into one DXF
' per block. CreateGeoAsset, CreatePreviewAsset, CreateObjAsset and CreateVisioAsset then copy
' files into each master's folder before master.xml is written, while module masters go through
' ProcessModule. Environment.ExitCode stays 1 until Run reaches its end.
Imports System.Runtime.InteropServices
Imports System.Threading
Imports devDept.Eyeshot
Imports devDept.Eyeshot.Entities
Imports devDept.Eyeshot.Translators
Imports Valvato.OpenXml
Imports Valvato.Vistable.TypeLibrary
Imports Valvato.Vistable.TypeLibrary.Models
Imports Valvato.Vistable.TypeLibrary.Primitives
Imports Valvato.Core
Imports Valvato.Vistable.Models.Core
Imports Valvato.Vistable.Touch.BasicObject
Imports Visio = Microsoft.Office.Interop.Visio

Public Class CustomVisioAssetConverter

#Region "EVENTS"
    ''' <summary>
    ''' Raised once per processed stencil with a percentage from 0 to 100. The masters pass reports
    ''' values from 0 to 50 and the module pass reports values from 50 to 100.
    ''' </summary>
    Public Event ProgressEvent(value As Integer)
    ''' <summary>
    ''' Raised by Run after the statistics workbook is written and before ExitCode is set to 0.
    ''' </summary>
    Public Event FinishedEvent()
#End Region

#Region "Safe Focus Change"
    ''' <summary>
    ''' These Win32 imports are used only by OnTimer. It uses them to locate a window by its title,
    ''' hide it, and put mouse capture and keyboard focus back where they were.
    ''' </summary>
    <DllImport("user32.dll", SetLastError:=True, CharSet:=CharSet.Auto)>
    Private Shared Function FindWindow(ByVal lpClassName As String, ByVal lpWindowName As String) As IntPtr

    End Function

    <DllImport("user32.dll", SetLastError:=True)>
    Private Shared Function SetWindowPos(ByVal hWnd As IntPtr, ByVal hWndInsertAfter As IntPtr, ByVal X As Int32, ByVal Y As Int32, ByVal cx As Int32, ByVal cy As Int32, ByVal uFlags As SetWindowPosFlags) As Boolean
    End Function

    <System.Runtime.InteropServices.DllImportAttribute("user32.dll", SetLastError:=True)>
    Private Shared Function GetFocus() As IntPtr
    End Function

    <DllImport("user32.dll", SetLastError:=True)>
    Private Shared Function GetCapture() As IntPtr
    End Function

    <DllImport("user32.dll", SetLastError:=True, CharSet:=CharSet.Ansi, ExactSpelling:=True)>
    Private Shared Function SetFocus(ByVal hwnd As IntPtr) As IntPtr
    End Function

    <DllImport("user32.dll", SetLastError:=True, CharSet:=CharSet.Ansi, ExactSpelling:=True)>
    Private Shared Function SetCapture(ByVal hwnd As IntPtr) As IntPtr
    End Function


    ''' <summary>
    ''' A timer built from only a callback starts disabled. SwitchVisioExportNotification starts and
    ''' stops it.
    ''' </summary>
    Private myTimer As New Threading.Timer(New Threading.TimerCallback(AddressOf OnTimer))
    ''' <summary>
    ''' These hold the focus and capture handles recorded on the last timer tick that did not find
    ''' the window. OnTimer restores them once the window appears.
    ''' </summary>
    Private currentFocus As IntPtr
    Private currentCapture As IntPtr

    ''' <summary>
    ''' Passing False starts polling at once and repeats every 50 ms. Passing True stops the timer.
    ''' ExportPageToDwgAndExtractBlocks passes False right before page.Export.
    ''' </summary>
    Private Sub SwitchVisioExportNotification(value As Boolean)
        If value = False Then
            myTimer.Change(0, 50)
        Else
            myTimer.Change(threading.Timeout.Infinite, Threading.Timeout.Infinite)
        End If
    End Sub

    ''' <summary>
    ''' Runs on a timer thread every 50 ms while polling is active. When the window is found, the
    ''' timer stops itself first so the hide runs only once. When the window is not found, the tick
    ''' records the current capture and focus so they can be put back later.
    ''' </summary>
    Private Sub OnTimer(state As Object)
        Dim handle As IntPtr = FindWindow(Nothing, "Visio-CAD-Zeichnungen")
        If handle <> System.IntPtr.Zero Then
            myTimer.Change(threading.Timeout.Infinite, Threading.Timeout.Infinite)
            ' Only HideWindow is set in the flags, and the other arguments are zeros.
            SetWindowPos(handle, 0, 0, 0, 0, 0, SetWindowPosFlags.HideWindow)
            SetCapture(currentCapture)
            SetFocus(currentFocus)
        Else
            'safe
            currentCapture = GetCapture()
            currentFocus = GetFocus()
        End If

    End Sub

    ''' <summary>
    ''' Only HideWindow from this set is used in the shown code.
    ''' </summary>
    <Flags()>
    Private Enum SetWindowPosFlags As UInt32
        SynchronousWindowPosition = &H4000
        DeferErase = &H2000
        DrawFrame = &H20
        FrameChanged = &H20
        HideWindow = &H80
        DoNotActivate = &H10
        DoNotCopyBits = &H100
        IgnoreMove = &H2
        DoNotChangeOwnerZOrder = &H200
        DoNotRedraw = &H8
        DoNotReposition = &H200
        DoNotSendChangingEvent = &H400
        IgnoreResize = &H1
        IgnoreZOrder = &H4
        ShowWindow = &H40
    End Enum
#End Region

#Region "PRIVATE PROPERTIES"
    ''' <summary>
    ''' Returns False, so every asset failure in ProcessStencils deletes the master folder and
    ''' leaves the master out of the catalog.
    ''' </summary>
    Private ReadOnly Property OnlyBinFiles As Boolean
        Get
            Return False
        End Get
    End Property
    ''' <summary>
    ''' While True, stencils recognized by IsValvatoFile are not converted.
    ''' </summary>
    Private ReadOnly Property IgnoreValvatoFiles As Boolean
        Get
            Return True
        End Get
    End Property
    ''' <summary>
    ''' Returns False, so Run always performs the masters pass before the module pass.
    ''' </summary>
    Private ReadOnly Property OnlyModules As Boolean
        Get
            Return False
        End Get
    End Property
    ''' <summary>
    ''' For example, this is C:\Users\x\AppData\Local\Temp\catvc. The stencil DWG files and the
    ''' per-block DXF files are written here, and the folder is shared by all stencils of a run.
    ''' </summary>
    Private ReadOnly Property TmpDir As String
        Get
            Return System.IO.Path.Combine(System.IO.Path.GetTempPath(), "catvc")
        End Get
    End Property
#End Region


#Region "CONSTRUCTOR"
    Public Sub New()
        ' ExitCode is set to 1 first, so any early return from Run leaves a failure code. Only the
        ' last step of Run sets it to 0.
        Environment.ExitCode = 1

        'Eventuell übergebene Argumente parsen
        Dim arguments As New CommandLineArgs(Environment.GetCommandLineArgs())
        ' Both arguments must be present, or neither is used. Field initializers have already
        ' filled VssPath and repoPath from the settings, and these values replace them.
        If arguments.Contains("-source") AndAlso arguments.Contains("-output") Then
            Log("Cmd-line arg -source: " & arguments("-source"))
            Me.VssPath = arguments("-source")
            Log("Cmd-line arg -output: " & arguments("-output"))
            Me.repoPath = arguments("-output")
        End If
    End Sub
#End Region

#Region "ENTRY POINT"
    Public Sub Run()

        Log("Process started.")
        Log("VssPath=" & VssPath)
        Log("RepoPath=" & repoPath)

        ' A new Statistics object is created for each Run. ProcessStencils fills its four lists,
        ' and the workbook at the end reads them.
        _stat = New Statistics()

        ' Only the parent of VssPath is checked here. A missing VssPath itself surfaces as a
        ' DirectoryNotFoundException, which is an IOException, when the stencils are listed.
        If Not System.IO.Directory.Exists(System.IO.Path.GetDirectoryName(VssPath)) Then
            Log("directory missing " & VssPath)
            Environment.ExitCode = 1
            Exit Sub
        End If

        'init eyeshot and vpl for 2d export later
        vpl = New ViewportLayout
        ' The viewport layout is created once per run. ExtractBlocks reuses it as scratch space
        ' for every block file it writes.
        vpl.Unlock("YOUR-EYESHOT-LICENSE-KEY")

        'create output dir
        Try
            ' CreateDirectory does nothing if the folder already exists. It only fails when the
            ' path cannot be created, and that ends the run with exit code 1.
            System.IO.Directory.CreateDirectory(repoPath)
        Catch ex As Exception
            Log(ex.ToString)
            Environment.ExitCode = 1
            Exit Sub
        End Try


        'create tmp dir
        Try
            System.IO.Directory.CreateDirectory(TmpDir)
        Catch ex As Exception
            Log(ex.ToString)
            Environment.ExitCode = 1
            Exit Sub
        End Try

        Dim visioApp As Visio.InvisibleApp = Nothing

        Try
            ' InvisibleApp starts Visio without showing its window. If Visio cannot be started,
            ' Run ends here with exit code 1.
            visioApp = New Visio.InvisibleApp
        Catch ex As Exception
            ' Exit with error code
            Log(ex.ToString())
            Environment.ExitCode = 1
            Return
        End Try

        ' Visio events and auto-recovery are turned off for the headless batch session.
        visioApp.EventsEnabled = False
        visioApp.AutoRecoverInterval = 0
        Try
            ' These raster settings fix the preview PNGs that visShape.Export writes later at 96
            ' pixels per inch, fitted to 250 by 250 pixels. If Visio rejects the settings, the
            ' error is ignored and its defaults apply.
            visioApp.Settings.SetRasterExportResolution(Visio.VisRasterExportResolution.visRasterUseCustomResolution, 96, 96, Visio.VisRasterExportResolutionUnits.visRasterPixelsPerInch)
            visioApp.Settings.SetRasterExportSize(Visio.VisRasterExportSize.visRasterFitToCustomSize, 250, 250, Visio.VisRasterExportSizeUnits.visRasterPixel)
        Catch ex As Exception
        End Try

        Dim stencils As New List(Of String)
        Try
            ' All subfolders are searched. I/O and access errors end the run with exit code 1, and
            ' any other exception is thrown again to the caller.
            stencils = System.IO.Directory.GetFiles(VssPath, "*.vss", System.IO.SearchOption.AllDirectories).ToList
        Catch ex As System.IO.IOException
            Log(ex.ToString())
            Environment.ExitCode = 1
            Exit Sub
        Catch ex As UnauthorizedAccessException
            Log(ex.ToString())
            Environment.ExitCode = 1
            Exit Sub
        Catch ex As Exception
            Throw
        End Try

        Log("Found vss: " & stencils.Count)

        ' The list is sorted by file size with the smallest stencil first, and both processing
        ' passes follow this order.
        stencils = stencils.ToList.OrderBy(Function(s) New System.IO.FileInfo(s).Length).ToList()

        ' The loop walks backwards so that removing an item does not shift the ones still to be
        ' checked.
        For ic As Integer = stencils.Count To 1 Step -1
            Dim stencil As String = stencils(ic - 1)
            If IgnoreValvatoFiles AndAlso IsValvatoFile(stencil) Then
                Log("skipping valvato stencil " & stencil)
                stencils.Remove(stencil)
            End If
        Next

        ' Catalogs whose names match the remaining stencils are emptied before any conversion
        ' starts, so re-running the converter does not keep stale master references.
        ClearCatalogs(stencils)

        Dim ignoredStencils As New List(Of String)

        Log("Converting masters")
        If Not OnlyModules Then
            ' The masters pass must run before the module pass. The module pass renames each
            ' stencil to .vs_ after it is done, and the masters pass would then fail to open it.
            ignoredStencils.AddRange(ProcessStencils(stencils, visioApp, False))
        End If
        Log("Converting modules")
        ignoredStencils.AddRange(ProcessStencils(stencils, visioApp, True))

        ' Any stencil reported by either pass is removed from the list. Each pass returns every
        ' stencil only once.
        stencils.RemoveAll(Function(s) ignoredStencils.Contains(s))


        ' Errors while quitting Visio are ignored, so the statistics are still written.
        Try
            visioApp.AlertResponse = 7
            visioApp.Quit()
        Catch ex As Exception

        End Try

        Dim sheet As New ExcelSheet
        sheet.Headers.AddRange(New String() {"foundModules", "convertedModules", "foundMachines", "convertedMachines"}.ToList)
        ' The row count is the largest of the four list counts, and a shorter list yields empty
        ' cells through the caught index error. For example, 3 found modules and 5 found machines
        ' give 5 rows, with blank module cells in rows 4 and 5.
        For i As Integer = 0 To System.Math.Max(System.Math.Max(System.Math.Max(_stat.ConvertedMachineAssets.Count, _stat.ConvertedModuleNames.Count), _stat.FoundMachineAssets.Count), _stat.FoundModuleNames.Count) - 1
            Dim foundModule As String = ""
            Try
                foundModule = _stat.FoundModuleNames(i)
            Catch ex As Exception

            End Try
            Dim foundMachine As String = ""
            Try
                foundMachine = _stat.FoundMachineAssets(i)
            Catch ex As Exception

            End Try
            Dim convertedModule As String = ""
            Try
                convertedModule = _stat.ConvertedModuleNames(i)
            Catch ex As Exception

            End Try
            Dim convertedMachine As String = ""
            Try
                convertedMachine = _stat.ConvertedMachineAssets(i)
            Catch ex As Exception

            End Try
            ' The cell order foundModule, convertedModule, foundMachine, convertedMachine matches the
            ' header order. The four columns are independent lists, so one row does not describe one item.
            sheet.DataRows.Add(ExcelCell.FromString(New String() {foundModule, convertedModule, foundMachine, convertedMachine}))
        Next
        Dim exporter As New ExcelExporter
        ' The workbook goes next to cvac.log in the logging folder and is overwritten by name on
        ' each run.
        exporter.WriteExcelFile(System.IO.Path.Combine(PublicSettingsProperty.Settings.LoggingPath, "cvac-stats.xlsx"), sheet)

        RaiseEvent FinishedEvent()
        Try
            Log("Process finished.")
            Environment.ExitCode = 0
        Catch ex As Exception
            'nop
        End Try
    End Sub

#End Region

#Region "PROCESS STENCIL"

    ''' <summary>
    ''' Runs one pass over all stencils. When onlyModules is False, only ordinary masters are
    ''' converted; when it is True, only masters for which IsModule holds are converted. Each
    ''' stencil is opened read-only, its masters are converted, and the stencil is closed together
    ''' with the work drawing. A catalog for the stencil is then written. The return value lists
    ''' each stencil that had at least one failure, without duplicates. A stencil that fails only in
    ''' part still gets a catalog with the masters that did succeed.
    ''' </summary>
    Private Function ProcessStencils(stencils As List(Of String), visioApp As Visio.Application, onlyModules As Boolean) As List(Of String)

        Dim failedStencils As New List(Of String)

        Dim stencilNumber As Integer

        For Each stencil As String In stencils

            ' This counter is 1-based, and the progress figures below are derived from it.
            stencilNumber += 1
            Log(stencil)

            Dim masters As New List(Of TypeLibrary.Models.IMaster)
            Dim modules As New List(Of TypeLibrary.Models.IMaster)

            ' All three dictionaries are keyed by the master's UniqueID parsed as a GUID, which is
            ' also the Guid of the model built from it. This lets the second loop find the dropped
            ' shape, the serialized bytes and the preview of each built master.
            Dim previewFileByMasterGuid As New Dictionary(Of Guid, String)
            Dim droppedShapeByMasterGuid As New Dictionary(Of Guid, Visio.Shape)
            Dim visioBinaryByItemGuid As New Dictionary(Of Guid, Byte())

            Dim vssDoc As Visio.Document
            Try
                ' The stencil is opened read-only, docked, left out of the recent-file list and
                ' with macros disabled. If it cannot be opened, it counts as failed and is
                ' skipped.
                vssDoc = visioApp.Documents.OpenEx(stencil, Visio.VisOpenSaveArgs.visOpenRO + Visio.VisOpenSaveArgs.visOpenDocked + Visio.VisOpenSaveArgs.visOpenDontList + Visio.VisOpenSaveArgs.visOpenMacrosDisabled)
            Catch ex As Exception
                Log(ex.ToString())
                failedStencils.Add(stencil)
                Continue For
            End Try
            visioApp.DoCmd(1671)
            ' Documents(2) is used as the work drawing. Every master of this stencil is dropped on
            ' its first page, and it is closed unsaved once this stencil is done.
            Dim workPage = visioApp.Documents(2).Pages(1)
            ' The scale cells are set before any master is dropped, so every dropped shape and the
            ' DWG export share the same page scale.
            With workPage.PageSheet
                .Cells("DrawingScale").Formula = 25
                .Cells("PageScale").Formula = 1
                .Cells("DrawingScaleType").Formula = 4
                .Cells("DrawingSizeType").Formula = 3
            End With

            'Masterobjekte erstellen

            For Each vssmaster As Visio.Master In vssDoc.Masters
                If IsModule(vssmaster) Then
                    If onlyModules Then
                        ' The repository provider is created and loaded only once, on the first
                        ' module found in the run. ProcessModule passes it to
                        ' ModuleManipulator.ConvertMasterToVtl.
                        If repoProvider Is Nothing Then
                            repoProvider = New RepositoryProviderService
                            repoProvider.SetV3Mode()
                            repoProvider.LoadAllMasters()
                        End If
                        _stat.FoundModuleNames.Add(vssmaster.Name)
                        Dim item As TypeLibrary.Models.IMaster = ProcessModule(vssmaster)
                        If item IsNot Nothing Then
                            modules.Add(item)
                            ' Statistics entries have the form name|guid|stencil. The same form is
                            ' used for machine assets, with Data3 in place of the name.
                            _stat.ConvertedModuleNames.Add(vssmaster.Name & "|" & item.Guid.ToString() & "|" & stencil)
                        Else
                            failedStencils.Add(stencil)
                            Log(vssmaster.Name & ": pocessModule failed.")
                        End If
                    End If
                Else

                    ' Ordinary masters are converted only in the masters pass, and modules are
                    ' ignored there.
                    If Not onlyModules Then

                        Dim d3prop As String = ""
                        Try
                            ' Data3 of the master's first shape names the 3D source file. If
                            ' reading it fails, the value stays empty, and the existence check
                            ' below then skips the master.
                            d3prop = vssmaster.Shapes(1).Data3
                        Catch exD3 As Exception
                            Log(vssmaster.Name & ": data3 failed.")
                        End Try
                        If d3prop.Trim.Length > 0 Then
                            _stat.FoundMachineAssets.Add(d3prop)
                        End If
                        ' GetObjFile returns an empty string unless Data3 mentions .wrl and a
                        ' matching .obj exists. Such a master is skipped without being counted as
                        ' a failure.
                        If Not System.IO.File.Exists(GetObjFile(d3prop)) Then
                            Log(vssmaster.Name & " 3d asset not found for " & d3prop)
                            Continue For
                        End If

                        Try
                            ' This works on the stencil's own master, opened read-only, before it
                            ' is dropped. A failure is logged, and the master is still dropped
                            ' unprepared.
                            PrepareMasterForDwgExport(vssmaster)
                        Catch ex As Exception
                            Log(ex.ToString())
                        End Try

                        Dim visShape As Visio.Shape = workPage.Drop(vssmaster, 0, 0)
                        ' The safety outline is hidden here, so the serialized Visio copy does not
                        ' include it. It is made visible again before the DWG export.
                        ToggleSALinePattern(visShape, False)

                        ' The dropped shape is wrapped as a clipboard data object. It is
                        ' serialized with Visio's type library minor version, which
                        ' CreateVisioAsset later also uses to name the output file.
                        Dim dao As New System.Windows.DataObject(visShape)

                        Dim res() As Byte = New Byte() {}

                        Try
                            res = DataObjectSerializer.SerializeToArray(dao, visShape.Application.TypelibMinorVersion)
                        Catch ex As Exception
                            failedStencils.Add(stencil)
                            Log(ex.ToString())
                            res = Nothing
                        End Try

                        If res Is Nothing Then
                            Log("shape to byte array serialization failed.")
                            failedStencils.Add(stencil)
                            Continue For
                        End If

                        ' A second master with the same UniqueID in one stencil is rejected here.
                        ' The stencil is then counted as failed, and the dropped shape stays on
                        ' the page.
                        If visioBinaryByItemGuid.ContainsKey(Guid.Parse(vssmaster.UniqueID)) Then
                            Log("duplicate guid detected: " & vssmaster.Name)
                            failedStencils.Add(stencil)
                            Continue For
                        Else
                            visioBinaryByItemGuid.Add(Guid.Parse(vssmaster.UniqueID), res)
                        End If

                        ' Showing the safety outline again means it becomes part of the DWG
                        ' export.
                        ToggleSALinePattern(visShape, True)

                        ' The drawing's copy of the master is renamed to its UniqueID, so the
                        ' block exported for it can be found by GUID in the DXF lookup below.
                        visShape.Master.Name = vssmaster.UniqueID


                        Dim item As TypeLibrary.Models.Master = BuildNewMasterFromLegacyMaster(vssmaster, visShape)

                        If item Is Nothing Then
                            Log("BuildNewMasterFromLegacyMaster FAILED.")
                            failedStencils.Add(stencil)
                            Continue For
                        Else
                            masters.Add(item)
                            If droppedShapeByMasterGuid.ContainsKey(Guid.Parse(vssmaster.UniqueID)) Then
                                Log("duplicate guid detected: " & vssmaster.Name)
                                failedStencils.Add(stencil)
                                Continue For
                            Else
                                droppedShapeByMasterGuid.Add(Guid.Parse(vssmaster.UniqueID), visShape)

                            End If
                        End If
                    End If
                End If
            Next

            Dim ignoredItems As New List(Of TypeLibrary.Models.IMaster)

            If masters.Count > 0 Then
                Dim dwgName As String = System.IO.Path.Combine(TmpDir, System.IO.Path.GetFileNameWithoutExtension(stencil) & ".dwg")
                ' The whole page is exported in one go. If that fails or yields no block, every
                ' master built from this stencil is left out of the catalog.
                If workPage.Shapes.Count > 0 AndAlso ExportPageToDwgAndExtractBlocks(workPage, dwgName) Then

                    Try
                        ' Deleting the safety layer together with its shapes after the DWG export
                        ' keeps the safety outlines out of the PNG previews exported below. Any
                        ' error here is ignored.
                        workPage.Layers(SafetyLayerName).Delete(1)
                    Catch ex As Exception

                    End Try

                    For Each item As TypeLibrary.Models.IMaster In masters

                        'for each block in this dir we need to create a geo asset

                        ' The block was exported under the master's upper-case UniqueID.
                        Dim blockFile As String = System.IO.Path.Combine(TmpDir, "_" + item.Guid.ToString.ToUpper.Substring(0, 30).Replace("{", "") & ".dxf")
                        If System.IO.File.Exists(blockFile) Then
                            Log("2d file found " & blockFile)
                        Else
                            'no geo = no master
                            failedStencils.Add(stencil)
                            Log(item.Name & ": 2d geometry file not found: " & blockFile)
                            ignoredItems.Add(item)
                            Continue For
                        End If


                        ' Every asset of a master is copied into a folder named after its Guid
                        ' under repoPath. DeleteMasterDirectory removes this same folder again on
                        ' failure.
                        Dim repoObjectDir As String = System.IO.Path.Combine(repoPath, item.Guid.ToString)
                        System.IO.Directory.CreateDirectory(repoObjectDir)

                        item.BasePath = repoObjectDir
                        Dim visShape As Visio.Shape = droppedShapeByMasterGuid(item.Guid)
                        ' Alignment boxes of the subshapes and then of the group are refreshed
                        ' after the safety shapes are deleted, before width and length are read
                        ' from the shape.
                        For Each s As Visio.Shape In visShape.Shapes
                            Try
                                s.UpdateAlignmentBox()
                            Catch ex As Exception
                                Log(ex.ToString())
                            End Try
                        Next

                        Try
                            visShape.UpdateAlignmentBox()
                        Catch ex As Exception
                            Log(ex.ToString())
                        End Try

                        Dim visioObject As IVisioVisTABLEBasicObject = _vboFactory.ManufactureAVisioVisTableBasicObject(visShape)


                        item.Width = visioObject.Width
                        item.Length = visioObject.Length

                        ' GetTempFileName creates an empty .tmp file, and the .png path derived
                        ' from it does not exist yet. The File.Exists check below therefore only
                        ' succeeds if Visio actually wrote the preview.
                        Dim pngFile As String = System.IO.Path.ChangeExtension(System.IO.Path.GetTempFileName, ".png")
                        Try
                            visShape.Export(pngFile)
                        Catch ex As Exception
                            failedStencils.Add(stencil)
                            Log(ex.ToString())
                        End Try

                        If System.IO.File.Exists(pngFile) Then
                            If previewFileByMasterGuid.ContainsKey(item.Guid) Then
                                Log("duplicate guid detected: " & item.Guid.ToString)
                                failedStencils.Add(stencil)
                                Continue For
                            Else
                                previewFileByMasterGuid.Add(item.Guid, pngFile)
                            End If
                        End If

                        'blockfile in items basepath kopieren
                        If ((CreateGeoAsset(item, blockFile)) = False) Then
                            Log("Processing geo asset failed.")
                            failedStencils.Add(stencil)
                            If Not OnlyBinFiles Then
                                DeleteMasterDirectory(item)
                                ignoredItems.Add(item)
                                Continue For
                            End If
                        End If

                        'preview convert+copy
                        Dim defaultPreview As String = ""
                        ' If no PNG was recorded, defaultPreview stays Nothing. CreatePreviewAsset
                        ' then succeeds only if it finds a JPG in the application data preview
                        ' folder.
                        previewFileByMasterGuid.TryGetValue(item.Guid, defaultPreview)
                        If ((CreatePreviewAsset(item, defaultPreview)) = False) Then
                            Log("Processing preview asset failed.")
                            failedStencils.Add(stencil)
                            If Not Me.OnlyBinFiles Then
                                DeleteMasterDirectory(item)
                                ignoredItems.Add(item)
                                Continue For
                            End If
                        End If

                        Dim d3 As String = ""
                        Try
                            ' Data3 is read again, this time from the dropped shape. When it is
                            ' empty, CreateObjAsset is not called at all.
                            d3 = droppedShapeByMasterGuid(item.Guid).Data3
                        Catch exD3 As Exception
                            Log(item.Name & ": data3 failed.")
                        End Try

                        If d3.Trim.Length = 0 OrElse ((CreateObjAsset(d3, item)) = False) Then
                            Log("Processing obj asset failed.")
                            failedStencils.Add(stencil)
                            If Not Me.OnlyBinFiles Then
                                DeleteMasterDirectory(item)
                                ignoredItems.Add(item)
                                Continue For
                            End If

                        End If

                        ' The switch is checked against the raw command-line arguments. When it is
                        ' present, no Visio binary is written, and the master is still serialized.
                        If Not Environment.GetCommandLineArgs.Contains("-skipBins") Then
                            If CreateVisioAsset(visioBinaryByItemGuid(item.Guid), item, workPage.Application.TypelibMinorVersion) = False Then
                                Log("Processing visio asset failed.")
                                failedStencils.Add(stencil)
                                DeleteMasterDirectory(item)
                                ignoredItems.Add(item)
                                Continue For
                            End If
                        Else
                            Log("Started with parameter -skipBins")
                        End If

                        If Not OnlyBinFiles Then
                            Try
                                ' master.xml is written last, so it lists every file asset added
                                ' above. Its statistics entry is recorded only after it has been
                                ' written.
                                item.Serialize(System.IO.Path.Combine(repoPath, item.Guid.ToString, "master.xml"))
                            Catch ex As Exception
                                Log(item.Name & ": serialization failed.")
                                failedStencils.Add(stencil)
                                DeleteMasterDirectory(item)
                                ' Every master skipped in this loop is left out of the catalog
                                ' below.
                                ignoredItems.Add(item)
                                Continue For
                            End Try

                            _stat.ConvertedMachineAssets.Add(d3 & "|" & item.Guid.ToString() & "|" & stencil)
                        End If

                    Next
                Else
                    Log("export page to dwg/extract blocks failed")
                    ignoredItems.AddRange(masters)
                End If
            Else
                Log("no machine masters build for this stencil")
            End If

            ' The work drawing is marked saved and closed without being written. The next stencil
            ' then gets a fresh Documents(2) after the DoCmd call.
            visioApp.Documents(2).Saved = True
            visioApp.Documents(2).Close()

            If vssDoc IsNot Nothing Then
                Try
                    vssDoc.Saved = True
                    vssDoc.Close()
                Catch ex As Exception
                    'nop
                End Try
            End If

            If onlyModules Then
                Log("renaming stencil: " & stencil)
                Try
                    ' For example, C:\Stencils\Pumps.vss becomes C:\Stencils\Pumps.vs_. A later
                    ' run's *.vss search no longer finds it.
                    System.IO.File.Move(stencil, System.IO.Path.Combine(System.IO.Path.GetDirectoryName(stencil), System.IO.Path.GetFileNameWithoutExtension(stencil) & ".vs_"))
                Catch exMove As Exception
                    Log("attempt to rename processed stencil failed: " & exMove.ToString())
                End Try
            End If


            If onlyModules Then
                ' For example, stencil 3 of 6 gives 50 %, which is sent as 75 in the module pass
                ' and as 25 in the other pass.
                RaiseEvent ProgressEvent(CInt((System.Math.Round((stencilNumber / stencils.Count) * 100, 0) / 2) + 50))
            Else
                RaiseEvent ProgressEvent(CInt(System.Math.Round((stencilNumber / stencils.Count) * 100, 0) / 2))
            End If

            Log(System.Math.Round((stencilNumber / stencils.Count) * 100, 0) & " % " & stencilNumber.ToString & " of " & stencils.Count.ToString)
            Console.WriteLine(System.Math.Round((stencilNumber / stencils.Count) * 100, 0) & " %")

#Region "UPDATE CATALOG"

            ' Masters skipped in the second loop are removed by reference. In the module pass,
            ' masters is empty, so the catalog holds only modules.
            Dim consideredMasters As List(Of TypeLibrary.Models.IMaster) = masters.Except(ignoredItems).ToList
            consideredMasters.AddRange(modules)

            If consideredMasters.Count > 0 Then
                Log("masters build: " & consideredMasters.Count)
                ' In the module pass, the catalog name gets a suffix, for example Pumps (modules)
                ' for Pumps.vss.
                If InsertIntoLibrary(stencil, consideredMasters, onlyModules) = False Then
                    Log("inserting new masters into lib failed.")
                    failedStencils.Add(stencil)
                End If
            End If

#End Region
        Next
        Return failedStencils.Distinct.ToList
    End Function

#End Region

#Region "MASTER FOLDER DELETE"
    ''' <summary>
    ''' Removes the master's folder under repoPath together with its contents. Errors, including a
    ''' folder that does not exist, are ignored.
    ''' </summary>
    Private Sub DeleteMasterDirectory(value As TypeLibrary.Models.IMaster)
        Dim moduleDir As String = System.IO.Path.Combine(repoPath, value.Guid.ToString())
        Try
            System.IO.Directory.Delete(moduleDir, True)
        Catch ex As Exception

        End Try
    End Sub
#End Region

#Region "MAPPING"

    ''' <summary>
    ''' Builds a model from the dropped shape using the wrapper from _vboFactory. The model's Guid
    ''' comes from the stencil master's UniqueID, which ties it to the DXF block and to the
    ''' dictionaries in ProcessStencils.
    ''' </summary>
    Private Function BuildNewMasterFromLegacyMaster(m As Visio.Master, shp As Visio.Shape) As TypeLibrary.Models.Master

        'd3 = data3 of base shape
        'name
        'typ
        'masterGUID
        'Read props from master shape


        Dim visioObject As IVisioVisTABLEBasicObject = _vboFactory.ManufactureAVisioVisTableBasicObject(shp)


        Dim nm As New TypeLibrary.Models.Master(Guid.Parse(m.UniqueID), visioObject.ObjectType)
        'For invisible layers dont create layer prop
        If visioObject.LayerCount = 1 Then
            nm.Layer = New LayerImplementation With {.Name = visioObject.LayerName}
        End If

        Dim fillColor As Drawing.Color
        Try
            ' FromWin32 reads the value as 0x00BBGGRR and sets alpha to 255. For example, 255
            ' gives #FFFF0000. Any error falls back to opaque white.
            fillColor = Drawing.ColorTranslator.FromWin32(visioObject.Color.LongValue)
            nm.Color2D = String.Format("#{0:X2}{1:X2}{2:X2}{3:X2}", fillColor.A, fillColor.R, fillColor.G, fillColor.B)

        Catch exFillColor As Exception
            nm.Color2D = "#FFFFFFFF"

        End Try


        nm.Name = m.Name
        nm.Tags.Add(m.Prompt)

        Dim stencilName As String = System.IO.Path.GetFileNameWithoutExtension(m.Document.Name)
        ' The first tag is the master's prompt, and the stencil name is added unless it equals the
        ' prompt. For example, for Pumps.vss the second tag is Pumps.
        If nm.Tags.Contains(stencilName) = False Then nm.Tags.Add(stencilName)

        Dim extIDProp As Integer
        If shp.CellExists("User.externalID", Visio.VisExistsFlags.visExistsAnywhere) Then
            ' ResultIU is a Double converted to text here, so 42 parses while 42.5 does not. Zero
            ' and negative results leave ModelsId unchanged.
            If Integer.TryParse(shp.Cells("User.externalID").ResultIU, extIDProp) Then
                If extIDProp > 0 Then nm.ModelsId = extIDProp
            End If
        End If

        nm.FontSize = visioObject.TextField.FontSize

        nm.Angle = visioObject.Angle
        nm.AreaType = visioObject.AreaTypeString
        For Each prop As TypeLibrary.Primitives.ILayoutObjectAttribute In visioObject.XMLAttributes
            nm.AttributesAdd(prop)
        Next

        nm.IsCollisionObject = visioObject.IsCollisionObject
        nm.IsFlowObject = visioObject.IsFlowObject
        nm.Shadow = visioObject.ThrowsShadow
        nm.ShowAreaLabel = visioObject.Area.Visible
        nm.ShowLabel = visioObject.Caption.Visible

        nm.Transparent = visioObject.IsTransparent3D
        nm.Visible = visioObject.IsVisibleIn3D
        ' A zero height is replaced by 1, and any other value is kept as it is.
        nm.zHeight = If(visioObject.zHeight = 0, 1, visioObject.zHeight)


        Return nm

    End Function

    ''' <summary>
    ''' A module model gets the master's UniqueID as its Guid and the type modul. Its tags come from
    ''' the prompt split at single spaces, so "pump  valve" with two spaces also yields an empty
    ''' tag.
    ''' </summary>
    Private Function BuildNewMasterFromLegacyModule(m As Visio.Master) As TypeLibrary.Models.Master

        'd3 = data3 of base shape
        'name
        'typ
        'masterGUID


        Dim item As New TypeLibrary.Models.Master(Guid.Parse(m.UniqueID), "modul")
        item.Name = m.Name
        item.Tags.AddRange(m.Prompt.Split(" "c))
        Return item
    End Function

#End Region

#Region "STENCIL CHECKS"

    ''' <summary>
    ''' A master is a module when its first shape has a User.Typ cell whose formula, ignoring case,
    ''' is the quoted string "modul". A master without shapes is never a module.
    ''' </summary>
    Private Function IsModule(m As Visio.Master) As Boolean
        Return m.Shapes.Count > 0 AndAlso m.Shapes(1).CellExists("User.Typ", Visio.VisExistsFlags.visExistsAnywhere) AndAlso m.Shapes(1).Cells("User.Typ").FormulaU.ToLower = """modul"""
    End Function


#End Region

#Region "EXCLUDE BY USER"
    ''' <summary>
    ''' This value comes from the settings when the instance is created, and the constructor may
    ''' replace it from -source.
    ''' </summary>
    Friend Property VssPath As String = PublicSettingsProperty.Settings.VssPath

    Private _repoPath As String = ""
    Friend Property RepositoryPath As String
        Get
            ' The first non-blank value is cached. If ModelRepoPaths is empty or cannot be read,
            ' the local model repository path is used instead.
            If _repoPath.Trim.Length = 0 Then
                Try
                    _repoPath = PublicSettingsProperty.Settings.ModelRepoPaths.First
                Catch ex As Exception
                    _repoPath = PublicSettingsProperty.Settings.LocalModelRepoPath
                End Try
                Return _repoPath
            Else
                Return _repoPath
            End If
        End Get
        Set(value As String)
            _repoPath = value
        End Set
    End Property

    ''' <summary>
    ''' RepositoryPath is copied once while the instance is built. Setting RepositoryPath afterwards
    ''' does not change the path the converter writes to; only the constructor's -output argument
    ''' does.
    ''' </summary>
    Private repoPath As String = RepositoryPath

#End Region

#Region "COPY TOOLS"

    Private vpl As ViewportLayout

    Private repoProvider As RepositoryProviderService


    ''' <summary>
    ''' PrepareMasterForDwgExport moves safety outlines onto the layer with this name, and
    ''' ProcessStencils deletes the same layer after the DWG export.
    ''' </summary>
    Private ReadOnly Property SafetyLayerName As String
        Get
            Return "valvato_vistable_safety"
        End Get
    End Property
#End Region

#Region "STATS"

    Private _stat As Statistics

    ''' <summary>
    ''' These four lists are filled independently of each other, and each entry is a plain string.
    ''' Run writes them into the statistics workbook as separate columns.
    ''' </summary>
    Private Class Statistics

        Public Sub New()

        End Sub

        Public Property FoundModuleNames As New List(Of String)

        Public Property FoundMachineAssets As New List(Of String)

        Public Property ConvertedModuleNames As New List(Of String)

        Public Property ConvertedMachineAssets As New List(Of String)


    End Class

#End Region

#Region "FACTORIES"
    Private _vboFactory As New VisioVisTableBasicObjectFactory
#End Region


#Region "MODULE 2 MASTERTYP"

    ''' <summary>
    ''' Wandelt Module in Mastermodule um
    ''' </summary>
    Private Function ProcessModule(m As Visio.Master) As TypeLibrary.Models.IMaster

        ' Returns Nothing when the temporary folder cannot be created, when the VTL conversion
        ' fails, when no VTL file results, or when master.xml cannot be written. In each of these
        ' cases, the caller marks the stencil as failed.
        Dim item As TypeLibrary.Models.IMaster = Nothing

        ' The default is 1 when the User.externalID cell is missing or not an integer. The value
        ' becomes the VTL file name, so 42 gives 00042.vtl and the default gives 00001.vtl.
        Dim extIDProp As Integer = 1

        Dim parsedID As Integer
        If m.Shapes(1).CellExists("User.externalID", Visio.VisExistsFlags.visExistsAnywhere) Then
            If Integer.TryParse(m.Shapes(1).Cells("User.externalID").ResultIU, parsedID) Then
                extIDProp = parsedID
            End If
        End If

        ' A fresh GUID per call gives each module its own temporary folder, so files from
        ' different modules do not overwrite one another. This GUID is not the module's model
        ' Guid.
        Dim moduleGuid As Guid = Guid.NewGuid
        Dim moduleDir As String = System.IO.Path.Combine(System.IO.Path.GetTempPath, moduleGuid.ToString())

        Try
            System.IO.Directory.CreateDirectory(moduleDir)
        Catch ex As Exception
            Log(ex.ToString)
            Return Nothing
        End Try

        Dim vtlFile As String = System.IO.Path.Combine(moduleDir, extIDProp.ToString("00000") & ".vtl")
        ' The file name comes from the same naming helper that CreateVisioAsset uses, keyed by the
        ' Visio type library version.
        Dim vsoFile As String = System.IO.Path.Combine(moduleDir, DataObjectSerializer.VisioAssetFileName(m.Application.TypelibMinorVersion))
        Dim previewFile As String = System.IO.Path.Combine(moduleDir, "preview.png")


        If ModuleManipulator.ConvertMasterToVtl(m, vtlFile, vsoFile, previewFile, repoProvider) Then
            Dim mm As TypeLibrary.Models.Master = BuildNewMasterFromLegacyModule(m)

            If System.IO.File.Exists(vtlFile) Then 'nur dann ok

                ' The output folder is named after the model Guid, which is the master's UniqueID.
                ' The VTL copy is logged but not checked, and the master is still built if the
                ' copy fails.
                System.IO.Directory.CreateDirectory(System.IO.Path.Combine(repoPath, mm.Guid.ToString))

                mm.Files.Add(New FileAsset(System.IO.Path.GetFileName(vtlFile), FileAssetTypes.Vtl))

                Try
                    System.IO.File.Copy(vtlFile, System.IO.Path.Combine(repoPath, mm.Guid.ToString, System.IO.Path.GetFileName(vtlFile)), True)
                Catch ex As Exception
                    Log(ex.ToString())
                End Try

                If System.IO.File.Exists(vsoFile) Then
                    Try
                        System.IO.File.Copy(vsoFile, System.IO.Path.Combine(repoPath, mm.Guid.ToString, System.IO.Path.GetFileName(vsoFile)), True)
                    Catch ex As Exception
                        Log(ex.ToString())
                    End Try
                    ' The cache entry is refreshed only when a Visio binary was produced for the
                    ' module.
                    DataObjectSerializer.EnforceCacheEntry(mm)
                End If

                If System.IO.File.Exists(previewFile) Then
                    mm.Files.Add(New FileAsset(System.IO.Path.GetFileName(previewFile), FileAssetTypes.Image))

                    Try
                        System.IO.File.Copy(previewFile, System.IO.Path.Combine(repoPath, mm.Guid.ToString, System.IO.Path.GetFileName(previewFile)), True)
                    Catch ex As Exception
                        Log(ex.ToString())
                    End Try
                End If

                Try
                    mm.Serialize(System.IO.Path.Combine(repoPath, mm.Guid.ToString, "master.xml"))
                Catch ex As Exception
                    Log(ex.ToString())
                    Return Nothing
                End Try

                item = mm

            End If
        Else
            Log("convertmastertovtl failed.")
            item = Nothing
        End If

        'clean

        Try
            ' Only the VTL file is removed from the temporary folder, after it has been copied.
            System.IO.File.Delete(vtlFile)
        Catch ex As Exception

        End Try
        Return item

    End Function


#End Region

#Region "ASSET2REPOS"
    ''' <summary>
    ''' The DXF entry is added to the model before copying. On a copy failure, the caller deletes
    ''' the folder and drops the model, so the entry is never serialized.
    ''' </summary>
    Private Function CreateGeoAsset(item As TypeLibrary.Models.IMaster, blockFile As String) As Boolean

        item.Files.Add(New FileAsset(System.IO.Path.GetFileName(blockFile), FileAssetTypes.Dxf))

        Try
            System.IO.File.Copy(blockFile, System.IO.Path.Combine(repoPath, item.Guid.ToString, System.IO.Path.GetFileName(blockFile)), True)
        Catch ex As Exception
            Log(ex.ToString())
            Return False
        End Try
        Return True
    End Function

    Private Function CreatePreviewAsset(item As TypeLibrary.Models.IMaster, defaultPath As String) As Boolean
        Dim previewFile As String = ""

        ' Candidates are checked in this order: {guid}.jpg in the preview folder, then the
        ' ModelsId with five digits and a k suffix (123 gives 00123k.jpg), then the exported PNG.
        ' The copy keeps the source file name.
        If System.IO.File.Exists(System.IO.Path.Combine(PublicSettingsProperty.Settings.VttAppDataPath, "preview", "{" & item.Guid.ToString() & "}.jpg")) Then
            previewFile = System.IO.Path.Combine(PublicSettingsProperty.Settings.VttAppDataPath, "preview", "{" & item.Guid.ToString() & "}.jpg")
        ElseIf System.IO.File.Exists(System.IO.Path.Combine(PublicSettingsProperty.Settings.VttAppDataPath, "preview", item.ModelsId.ToString("00000") & "k.jpg")) Then
            previewFile = System.IO.Path.Combine(PublicSettingsProperty.Settings.VttAppDataPath, "preview", item.ModelsId.ToString("00000") & "k.jpg")
        Else
            previewFile = defaultPath
        End If

        If System.IO.File.Exists(previewFile) Then
            'add preview file
            item.Files.Add(New FileAsset(System.IO.Path.GetFileName(previewFile), FileAssetTypes.Image))
            Try
                System.IO.File.Copy(previewFile, System.IO.Path.Combine(repoPath, item.Guid.ToString, System.IO.Path.GetFileName(previewFile)), True)
            Catch ex As Exception
                Log(ex.ToString())
                Return False
            End Try
        Else
            Log(item.Name & ": preview missing.")
            Return False

        End If
        Return True
    End Function

    ''' <summary>
    ''' A Data3 value is mapped only if it contains .wrl in any letter case. For example,
    ''' C:\Models\Pump.WRL maps to Pump.obj in the Wavefront folder. An empty string is returned
    ''' when there is no .wrl or no such .obj exists.
    ''' </summary>
    Private Function GetObjFile(d3 As String) As String
        Dim d3Lower As String = d3.ToLower()
        If d3Lower.Contains(".wrl") Then
            Dim res As String = System.IO.Path.Combine(PublicSettingsProperty.Settings.WavefrontPath, System.IO.Path.GetFileNameWithoutExtension(d3) & ".obj")
            If System.IO.File.Exists(res) Then
                Return res
            End If
        End If
        Return ""
    End Function

    ''' <summary>
    ''' Only a missing source .obj makes this return False. When ObjUtils.CopyObjWithFilesToDir
    ''' returns False, the OBJ entry is not added but the method still returns True.
    ''' </summary>
    Private Function CreateObjAsset(d3 As String, item As TypeLibrary.Models.IMaster) As Boolean

        Dim srcObjFile As String = GetObjFile(d3)

        If System.IO.File.Exists(srcObjFile) Then
            If ObjUtils.CopyObjWithFilesToDir(srcObjFile, System.IO.Path.Combine(repoPath, item.Guid.ToString)) Then
                item.Files.Add(New FileAsset(System.IO.Path.GetFileName(srcObjFile), FileAssetTypes.Obj))
            End If
        Else
            Log(d3 & ": file missing.")
            Return False
        End If

        Return True

    End Function

    ''' <summary>
    ''' The bytes go to a file in the system temp folder named per Visio version. That file is
    ''' overwritten for each master and then copied under the same name into the master's folder.
    ''' </summary>
    Private Function CreateVisioAsset(result() As Byte, item As TypeLibrary.Models.IMaster, visioVersion As Integer) As Boolean
        Dim tmpDatFile As String = System.IO.Path.Combine(System.IO.Path.GetTempPath, DataObjectSerializer.VisioAssetFileName(CShort(visioVersion)))

        If result IsNot Nothing Then


            Try
                ' A write error is only logged here. The existence check that follows decides the
                ' result, and a file left from an earlier master would still be copied.
                System.IO.File.WriteAllBytes(tmpDatFile, result)
            Catch ex As Exception
                Log(ex.ToString())
            End Try

            If System.IO.File.Exists(tmpDatFile) Then

                Try
                    System.IO.File.Copy(tmpDatFile, System.IO.Path.Combine(repoPath, item.Guid.ToString, System.IO.Path.GetFileName(tmpDatFile)), True)
                Catch ex As Exception
                    Log(ex.ToString())
                    Return False
                End Try

                DataObjectSerializer.EnforceCacheEntry(item)
            Else
                Log(item.Name & ": bin file missing.")
                Return False
            End If

        Else
            Log(item.Name & ": serialization of dataobject failed.")
            Return False

        End If
        Return True
    End Function

#End Region

#Region "LIB CLEING"

    ''' <summary>
    ''' Empties catalogs named exactly like a stencil's file name without its extension. The library
    ''' is saved only if at least one catalog was emptied. If the library file exists but cannot be
    ''' read, nothing is changed.
    ''' </summary>
    Private Sub ClearCatalogs(stencils As List(Of String))
        'MASTER IM KATALOG LÖSCHEN
        Dim userLibrary As TypeLibrary.Models.ILibrary = GetUserLib()
        Dim updated As Boolean
        If userLibrary IsNot Nothing Then
            For Each stencil As String In stencils
                Dim catalogName As String = System.IO.Path.GetFileNameWithoutExtension(stencil)

                Dim catalog As TypeLibrary.Models.ICatalog = userLibrary.Catalogs.Where(Function(c) c.Name = catalogName).FirstOrDefault

                If catalog IsNot Nothing Then
                    updated = True
                    catalog.Masters.Clear()
                End If
            Next
            If updated = True Then
                Try
                    userLibrary.Serialize(System.IO.Path.Combine(repoPath, "user.models.library.xml"))
                Catch ex As Exception
                    Log(ex.ToString())
                End Try

            End If
        End If
    End Sub

    ''' <summary>
    ''' If no library file exists yet, a new empty library with an empty repository is returned. If
    ''' the existing file cannot be deserialized, Nothing is returned, and callers treat that as
    ''' failure.
    ''' </summary>
    Private Function GetUserLib() As TypeLibrary.Models.ILibrary
        Dim userLibrary As TypeLibrary.Models.Library

        userLibrary = Nothing
        If System.IO.File.Exists(System.IO.Path.Combine(repoPath, "user.models.library.xml")) Then
            Try
                userLibrary = TypeLibrary.Models.Library.Deserialize(System.IO.Path.Combine(repoPath, "user.models.library.xml"), Nothing)
            Catch ex As Exception
                Log(ex.ToString())
                Return Nothing
            End Try
        Else
            userLibrary = New TypeLibrary.Models.Library(New TypeLibrary.Models.Repository(""))
        End If
        Return userLibrary

    End Function

    ''' <summary>
    ''' The library is reloaded from disk on each call, so catalogs added for earlier stencils are
    ''' kept. A new catalog is added holding only the GUIDs of the given masters, and the whole
    ''' library is then saved again.
    ''' </summary>
    Private Function InsertIntoLibrary(stencil As String, newMasters As List(Of TypeLibrary.Models.IMaster), modules As String) As Boolean
        Dim userLibrary As TypeLibrary.Models.Library
        userLibrary = GetUserLib()

        If userLibrary Is Nothing Then
            Return False
        End If


        Dim catalogName As String = System.IO.Path.GetFileNameWithoutExtension(stencil)
        If modules Then
            catalogName = catalogName + " (modules)"
        End If
        Dim catalog As New TypeLibrary.Models.Catalog(userLibrary, catalogName)
        userLibrary.Catalogs.Add(catalog)

        For Each m As TypeLibrary.Models.IMaster In newMasters
            catalog.Masters.Add(m.Guid)

        Next
        Try
            userLibrary.Serialize(System.IO.Path.Combine(repoPath, "user.models.library.xml"))
        Catch ex As Exception
            Log(ex.ToString())
            Return False
        End Try
        Return True
    End Function
#End Region

#Region "DWG EXTRACT BLOCKS"

    ''' <summary>
    ''' Works on the first shape of the stencil master. Each subshape whose Data2 is
    ''' Sicherheitsabstand, in any letter case, gets line pattern 1, is taken off every layer and is
    ''' placed only on the safety layer. Each subshape whose Data2 is Flaeche is deleted.
    ''' </summary>
    Private Sub PrepareMasterForDwgExport(m As Visio.Master)
        Dim sw As New Stopwatch
        sw.Start()
        Dim msh As Visio.Shape = Nothing
        Try
            msh = m.Shapes(1)
        Catch ex As Exception
            Log(ex.ToString())
        End Try
        If msh IsNot Nothing Then


            ' The loop walks backwards, because deleting a subshape shifts the indexes of the
            ' shapes after it.
            For ii As Integer = msh.Shapes.Count To 1 Step -1
                Dim s As Visio.Shape = msh.Shapes(ii)
                Dim data2 As String = s.Data2.ToLower

                Select Case data2
                    Case "Sicherheitsabstand".ToLower

                        'linepattern is invisible, other props
                        s.Cells("linepattern").ResultIU = 1
                        'remove from any layer
                        For ilayer As Integer = s.LayerCount To 1 Step -1
                            ' Layers are removed from the highest index down, since each removal
                            ' lowers LayerCount.
                            s.Layer(ilayer).Remove(s, 0)
                        Next

                        'get safety layer
                        Dim safetyLayer As Visio.Layer = Nothing
                        For Each la As Visio.Layer In m.Layers
                            If la.Name = Me.SafetyLayerName Then
                                safetyLayer = la
                                Exit For
                            End If
                        Next

                        'create llayer
                        If safetyLayer Is Nothing Then
                            ' The safety layer is created on the master only if it is missing, so
                            ' repeated preparation reuses it.
                            safetyLayer = m.Layers.Add(Me.SafetyLayerName)
                        End If

                        'add to llayer
                        If safetyLayer IsNot Nothing Then
                            safetyLayer.Add(s, 0)

                        End If


                    Case "Flaeche".ToLower
                        s.Delete()
                    Case Else
                        'nop
                End Select
            Next
            sw.Stop()
        End If


    End Sub

    ''' <summary>
    ''' Only the first subshape whose Data2 is Sicherheitsabstand is changed. In VB, CInt(True) is
    ''' -1, so True sets line pattern 1 and False sets 0.
    ''' </summary>
    Private Sub ToggleSALinePattern(shp As Visio.Shape, value As Boolean)

        For i As Integer = shp.Shapes.Count To 1 Step -1
            Dim s As Visio.Shape = shp.Shapes(i)
            If s.Data2.ToLower = "Sicherheitsabstand".ToLower Then
                s.Cells("linepattern").ResultIU = System.Math.Abs(CInt(value))
                Exit Sub
            End If
        Next
    End Sub

    Private Function ExportPageToDwgAndExtractBlocks(page As Visio.Page, dwgPath As String) As Boolean
        ' An older DWG with the same stencil name is deleted first, so ExtractBlocks cannot read a
        ' file left by an earlier export. If it cannot be deleted, the method returns False.
        If System.IO.File.Exists(dwgPath) Then
            Try
                System.IO.File.Delete(dwgPath)
            Catch ex As Exception
                Return False
            End Try
        End If

        ' Polling starts right before the export. On success, OnTimer stops it once it finds the
        ' window; on an export error, it is stopped here.
        SwitchVisioExportNotification(False)
        Log("exporting page with " & page.Shapes.Count & " shapes to dwg: " & dwgPath)
        Try

            page.Export(dwgPath)

        Catch ex As Exception
            Log(ex.ToString())
            SwitchVisioExportNotification(True)
            Return False

        End Try

        Dim dirBlocks As List(Of String) = ExtractBlocks(dwgPath, TmpDir)

        ' The method returns True when at least one DXF block file was written to TmpDir.
        Return (dirBlocks.Count > 0)

    End Function



    ''' <summary>
    ''' Reads the DWG with Eyeshot and writes one DXF per usable block into outputDirectory, named
    ''' after the block key. It returns the paths of the files that were actually written.
    ''' </summary>
    Private Function ExtractBlocks([file] As String, outputDirectory As String) As List(Of String)
        Dim dxfBlockFiles As New List(Of String)

        If Not System.IO.File.Exists([file]) Then
            Return New List(Of String)
        End If

        '1. read dwg
        Dim read As New ReadAutodesk([file], Nothing, False, CType(0, ReadAutodesk.hatchImportType))
        read.DoWork()

        '2. create dict with key=blockname( remove special case for foreach loop) and value= block
        Dim myblocks As New Dictionary(Of String, Block)

        For Each b As Block In read.Blocks

            ' Blocks whose key contains $TD_AUDIT_GENERATED_ are skipped, and so are blocks
            ' without entities.
            If b.GetKey().Contains("$TD_AUDIT_GENERATED_") Then
                Log("skipping block " & b.GetKey)
                Continue For
            End If
            If b.Entities.Count = 0 Then
                Log("skipping block " & b.GetKey)
                Continue For
            End If
            myblocks.Add(b.GetKey, b)

        Next

        '3. write new file for every block with only this blocks entities
        vpl.Entities.Clear()
        vpl.Blocks.Clear()
        vpl.Layers.Clear()

        ' Layers and text styles are loaded once and kept for all blocks, while entities and
        ' blocks are cleared again for every file.
        read.FillLayers(vpl)
        read.FillTextStyles(vpl)

        If myblocks.Count = 0 Then
            Log([file] & ": myblocks =0 !")
            Return New List(Of String)
        End If

        For Each kvp As KeyValuePair(Of String, Block) In myblocks
            vpl.Entities.Clear()
            vpl.Blocks.Clear()

            vpl.Blocks.Add(kvp.Value)
            ' A reference to the block is placed at the origin with factor 10 on each axis and no
            ' rotation. Exploding it puts plain geometry into the viewport, so each DXF holds only
            ' that block's entities.
            Dim bref As New BlockReference(0, 0, 0, kvp.Key, 10, 10, 10, 0)
            vpl.Entities.AddRange(bref.Explode(vpl.Blocks, True, False, Nothing))

            Dim blockfile As String = System.IO.Path.Combine(outputDirectory, kvp.Key & ".dxf")
            Dim write As New WriteAutodesk(New WriteParamsWithTextStyles(vpl, False), blockfile)
            write.DoWork()

            If System.IO.File.Exists(blockfile) Then
                Log("file: " & [file] & " block: " & kvp.Key & "; dxf block file written: " & blockfile)
                dxfBlockFiles.Add(blockfile)
            Else
                Log(blockfile & " :write failed")
            End If
        Next

        Return dxfBlockFiles
    End Function

#End Region

#Region "FACTORIES"

    Private Partial Class VisioVisTableBasicObjectFactory
        Implements IVisioVisTABLEBasicObjectFactory

        ''' <summary>
        ''' Wraps the shape as 017's visTABLEBasicObject.
        ''' </summary>
        Public Function ManufactureAVisioVisTableBasicObject(value As Visio.Shape) As IVisioVisTABLEBasicObject Implements IVisioVisTABLEBasicObjectFactory.ManufactureAVisioVisTableBasicObject
            Return New visTABLEBasicObject(value)
        End Function
    End Class
#End Region


#Region "UTILITY"
    ''' <summary>
    ''' Writes a timestamped line to cvac.log in the logging folder. Any error while logging is
    ''' ignored, so logging never stops the conversion.
    ''' </summary>
    Private Shared Sub Log(value As String)
        Try
            Valvato.Core.IO.File.WriteTextToFile(System.IO.Path.Combine(PublicSettingsProperty.Settings.LoggingPath, "cvac.log"), Now.ToString & ": " & value & vbNewLine)
        Catch ex As Exception
            'last resort
        End Try
    End Sub

    ''' <summary>
    ''' Turns each pair of hex digits into one byte. For example, "0A1F" gives 10 and 31. An
    ''' odd-length string throws, because the last Substring runs past the end.
    ''' </summary>
    Private Function StringToByteArray(hex As String) As Byte()
        Return Enumerable.Range(0, hex.Length).Where(Function(x) x Mod 2 = 0).[Select](Function(x) Convert.ToByte(hex.Substring(x, 2), 16)).ToArray()
    End Function

    ''' <summary>
    ''' Returns the first index where needle occurs in haystack, or -1 if it does not occur. A
    ''' needle longer than the haystack gives -1, and an empty needle gives 0.
    ''' </summary>
    Private Function SearchBytes(haystack() As Byte, needle() As Byte) As Integer
        Dim len As Integer = needle.Length
        Dim limit As Integer = haystack.Length - len
        For i As Integer = 0 To limit
            Dim k As Integer = 0
            While k < len
                If needle(k) <> haystack(i + k) Then Exit While
                k += 1
            End While
            If k = len Then Return i
        Next
        Return -1
    End Function

    Private Function IsValvatoFile(path As String) As Boolean
        If Not System.IO.File.Exists(path) Then
            Return False
        End If

        ' A stencil with this name is never treated as an Valvato file.
        If System.IO.Path.GetFileNameWithoutExtension(path).ToLower = "eigenemodule" Then
            Return False
        End If

        ' The array holds 4096 bytes. A shorter file leaves the rest as zeros, so only a marker
        ' that lies entirely within the first 4096 bytes is found.
        Dim fileBytes(4095) As Byte

        Using fileStream As New System.IO.FileStream(path, System.IO.FileMode.Open, System.IO.FileAccess.Read, System.IO.FileShare.ReadWrite)
            fileStream.Read(fileBytes, 0, fileBytes.Length)
        End Using

        ' The hex literal is turned into the byte marker searched for in the file's first bytes.
        Dim byteseq As Byte() = StringToByteArray("706C6176697320476D6248")

        Return SearchBytes(fileBytes, byteseq) > -1

    End Function


#End Region

End Class
