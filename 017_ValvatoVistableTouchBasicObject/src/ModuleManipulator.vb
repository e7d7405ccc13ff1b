' Turns Visio shapes into packaged module assets. The outputs are a zip-based .vtl archive holding
' a saved .vsd drawing and a layout XML file, a binary serialized image of the grouped shapes, and
' usually a PNG preview. LayoutItemsToAssets copies a user selection into a hidden Visio instance.
' ConvertMasterToVtl drops a master onto a new page of the master's own application. VtlsToBin
' rebuilds only the binary file from the .vsd stored in existing archives. All three clear old
' outputs with DeleteAssets, reduce the page to one shape with GroupSelection and write it with
' SaveBin, while Log records failures instead of throwing.
Imports Microsoft.Office.Interop.Visio
Imports Valvato.Vistable.TypeLibrary.LayoutObjectTypes
Imports Valvato.Vistable.TypeLibrary.Primitives

Public Class ModuleManipulator

    ''' <summary>
    ''' Returns False when the selection is empty, Visio cannot start, old outputs cannot be
    ''' deleted, fewer than two shapes are found, or any save step fails. Otherwise it returns the
    ''' result of adding the .vsd to the .vtl archive. Masters are loaded even when the selection
    ''' turns out empty.
    ''' </summary>
    Public Shared Function LayoutItemsToAssets(sourcePage As Page, repoProvider As Models.Core.RepositoryProviderService,
                                       uniqueDirectoryPath As String, selection As List(Of ILayoutObject)) As Boolean

        repoProvider.LoadAllMasters()

        ' This returns before the hidden instance exists, so there is nothing to quit.
        If selection.Count = 0 Then
            Return False
        End If

        Dim app As InvisibleApp = Nothing
        Try
            app = New InvisibleAppClass
        Catch ex As Exception
            MsgBox(ex.ToString)
            Return False
        End Try

        Dim vsdPath As String = IO.Path.Combine(uniqueDirectoryPath, "module.vsd")
        Dim vtlPath As String = IO.Path.Combine(uniqueDirectoryPath, "module.vtl")
        ' The binary file name depends on this instance's TypelibMinorVersion, and SaveBin
        ' serializes with the version of the same application, so name and content match.
        Dim binPath As String = IO.Path.Combine(uniqueDirectoryPath, Models.Core.DataObjectSerializer.VisioAssetFileName(app.TypelibMinorVersion))
        Dim pngPath As String = IO.Path.Combine(uniqueDirectoryPath, "module.png")
        ' Old outputs in the folder are removed before anything is written. If one cannot be
        ' deleted, the hidden instance is shut down and the call fails.
        If Not DeleteAssets(vtlPath, vsdPath, binPath, pngPath) Then
            QuitApp(app)
            Return False
        End If

        ' open our draw page
        app.DoCmd(1671)
        Dim destinationPage As Page = Nothing
        Try
            destinationPage = app.ActivePage
        Catch ex As Exception
            MsgBox(ex.ToString)
            QuitApp(app)
            Return False
        End Try

        ' basic setup 
        SetupPage(destinationPage)

        ' postcondition: page only contains our user selected shapes
        Dim selObj As Selection
        ' The selection starts empty and only shapes matching the given layout objects are added.
        selObj = sourcePage.CreateSelection(VisSelectionTypes.visSelTypeEmpty, VisSelectMode.visSelModeSkipSuper)
        For Each lo As ILayoutObject In selection
            Dim sh As Shape = Nothing
            Try
                ' Shapes are looked up by a name built from the layout object's GUID, in braces
                ' and upper case. A GUID 1a2b-... gives "{1A2B-...}". A missing shape throws, the
                ' error is swallowed, and that object is skipped.
                sh = sourcePage.Shapes.Item(String.Format("{{{0}}}", lo.Guid.ToString.ToUpper))
            Catch ex As Exception
            End Try
            If sh IsNot Nothing Then
                ' Data1 carries the source shape's GUID through copy and paste. The loop at the
                ' shape pass compares it with the layout objects' GUIDs to pair each pasted shape
                ' with its source object.
                sh.Data1 = sh.UniqueID(VisUniqueIDArgs.visGetOrMakeGUID)
                selObj.Select(sh, VisSelectArgs.visSelect)
            End If
        Next

        ' A single matched shape is not enough to build a module here.
        If selObj.Count < 2 Then
            QuitApp(app)
            Return False
        End If

        Try
            ' NoTranslate keeps the pasted shapes at their original coordinates instead of
            ' offsetting them.
            selObj.Copy(VisCutCopyPasteCodes.visCopyPasteNoTranslate)
        Catch ex As Exception
            QuitApp(app)
            Return False
        End Try
        Try
            destinationPage.Paste(VisCutCopyPasteCodes.visCopyPasteNoTranslate)
        Catch ex As Exception
            QuitApp(app)
            Return False
        End Try

        Try
            destinationPage.ResizeToFitContents()
        Catch ex As Exception
            Log(ex.ToString)
        End Try
        Try
            app.AlertResponse = 1
        Catch ex As Exception
            Log(ex.ToString)
        End Try

        ' Each call gets its own uniquely named temp folder for the layout data. Save later writes
        ' the XML file there, and it is added to the archive.
        Dim tempLayoutDataPath As String = IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid.ToString)
        Try
            IO.Directory.CreateDirectory(tempLayoutDataPath)
        Catch ex As Exception
            Log(ex.ToString)
        End Try
        Dim layoutObjects As New LayoutObjectTypes.BasicLayout(tempLayoutDataPath)
        layoutObjects.Load()
        For Each shp As Shape In app.ActivePage.Shapes
            Dim lo = (From cur In selection Where cur.Guid = Guid.Parse(shp.Data1)).FirstOrDefault
            If lo IsNot Nothing Then
                ' Shapes of type "modulMaster" stay on the page and in the drawing, but they get
                ' no entry in the layout data.
                If lo.VistableType <> "modulMaster" Then
                    Dim loCopy As TypeLibrary.LayoutObjectTypes.ILayoutObject = Nothing
                    Try
                        ' The copy takes the pasted shape's unique ID as its GUID. If copying
                        ' fails, this shape is skipped, including the User.Gruppe cleanup below.
                        loCopy = lo.CopyToNew(Guid.Parse(shp.UniqueID(VisUniqueIDArgs.visGetOrMakeGUID)))
                    Catch ex As Exception
                        MsgBox(ex.ToString)
                        Continue For
                    End Try
                    Model.Utils.CopyPosition2D(lo, loCopy)
                    ' attempt to set master id
                    AssignMasterId(loCopy, repoProvider)
                    ' set data1 to guid so objects can get assigned correctly once reimported.
                    shp.Data1 = loCopy.Guid.ToString
                    layoutObjects.Objects.Add(loCopy)
                End If
            End If
            ' Remove legacy grouping leftovers from datashapes
            If shp.CellExists("User.Gruppe", VisExistsFlags.visExistsAnywhere) <> 0 Then
                shp.Cells("User.Gruppe").Formula = ""
            End If
        Next

        ' save shape to file
        ' first try to create directory where we will save our new shape
        Try
            IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(vsdPath))
        Catch ex As Exception
            Log(ex.ToString)
            QuitApp(app)
            Return False
        End Try

        ' try to save the newly created shape
        Try
            ' The drawing and the PNG are saved before grouping, so the .vsd keeps the shapes
            ' ungrouped while the binary file holds the single group.
            app.ActiveDocument.SaveAs(vsdPath)
        Catch ex As Exception
            Log(ex.ToString)
            QuitApp(app)
            Return False
        End Try

        Try
            destinationPage.Export(pngPath)
        Catch ex As Exception
            Log(ex.ToString)
            QuitApp(app)
            Return False
        End Try

        selObj = destinationPage.CreateSelection(VisSelectionTypes.visSelTypeAll, VisSelectMode.visSelModeSkipSuper)

        Dim grp As Shape = GroupSelection(selObj)

        If grp Is Nothing Then
            Log("Group is nothing")
            QuitApp(app)
            Return False
        End If

        If Not SaveBin(grp, binPath) Then
            Log("save bin failed")
            QuitApp(app)
            Return False
        End If

        Try
            layoutObjects.Save()
        Catch ex As Exception
            Log(ex.ToString)
            QuitApp(app)
            Return False
        End Try

        ' If Save produced no XML file under this name, the archive is built without layout data.
        Dim tempXmlPath As String = IO.Path.Combine(tempLayoutDataPath, "LayoutData.v1.xml")

        If IO.File.Exists(tempXmlPath) Then
            ' The XML is added at the archive root first; the .vsd is added after the instance has
            ' quit.
            If Not Core.IO.Zip.AddAndReplaceOneEntry(vtlPath, tempXmlPath, "") Then
                Log("addAndReplaceOneEntry failed")
                QuitApp(app)
                Return False
            End If
        End If

        QuitApp(app)

        ' The temporary .vsd is deleted once it is archived; a failed delete does not change the
        ' result.
        Dim succeed = Core.IO.Zip.AddAndReplaceOneEntry(vtlPath, vsdPath, "")
        Try
            IO.File.Delete(vsdPath)
        Catch ex As Exception

        End Try

        Return succeed

    End Function

    ''' <summary>
    ''' Closes the documents of the hidden Visio instance without saving and quits it, at the
    ''' end of LayoutItemsToAssets and before its early failure returns. Failures are logged.
    ''' </summary>
    Private Shared Sub QuitApp(app As InvisibleApp)
        Try
            app.AlertResponse = 7 ' close all documents without saving
        Catch ex As Exception
            Log(ex.ToString)
        End Try
        Try
            app.Quit()
        Catch ex As Exception
            Log(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Applies fixed scale and size settings and a 100 mm grid to the page sheet. It also sets
    ''' handle, alignment box, selection and double-click cells on the document's Normal style. With
    ''' AutoSize off, the page size only changes through the explicit ResizeToFitContents calls made
    ''' after shapes arrive.
    ''' </summary>
    Private Shared Sub SetupPage(drawPage As Page)
        Dim ps As Shape = drawPage.PageSheet
        ps.Cells("DrawingScale").Formula = 25
        ps.Cells("PageScale").Formula = 1
        ps.Cells("DrawingScaleType").Formula = 4
        ps.Cells("DrawingSizeType").Formula = 3
        ps.Cells("XGridSpacing").FormulaU = "100mm"
        ps.Cells("YGridSpacing").FormulaU = "100mm"
        Dim d As Document = drawPage.Document
        d.Styles("Normal").Cells("NoObjHandles").Formula = True
        d.Styles("Normal").Cells("NoCtlHandles").Formula = True
        d.Styles("Normal").Cells("NoAlignBox").Formula = True
        d.Styles("Normal").Cells("SelectMode").Formula = 0
        d.Styles("Normal").Cells("EventDblClick").Formula = 0
        drawPage.AutoSize = False
    End Sub

    ''' <summary>
    ''' Serializes the given visio object using our project's <c>DataObjectSerializer</c>.
    ''' </summary>
    ''' <param name="value">The data object wrapped around the Visio object.</param>
    ''' <returns><c>byte</c> array representing our serialized data object.</returns>
    Private Shared Function SerializeVisioObject(value As System.Windows.DataObject, visioVersion As Short) As Byte()
        Dim serializer As New Models.Core.DataObjectSerializer
        Dim result As Byte() = New Byte() {}
        Try
            ' Any exception yields Nothing, which SaveBin treats as failure.
            result = Models.Core.DataObjectSerializer.SerializeToArray(value, visioVersion)
        Catch ex As Exception
            Log(ex.ToString)
            result = Nothing
        End Try
        Return result
    End Function

    ''' <summary>
    ''' Only physical layout objects get a master ID. If the repository returns no master, the
    ''' existing MasterId is left unchanged.
    ''' </summary>
    Private Shared Sub AssignMasterId(vlo As TypeLibrary.LayoutObjectTypes.ILayoutObject, repoProvider As Models.Core.RepositoryProviderService)
        ' attempt to set master id
        If TypeOf vlo Is TypeLibrary.LayoutObjectTypes.IPhysicalLayoutObject Then
            Dim m = repoProvider.GetMaster(DirectCast(vlo, TypeLibrary.LayoutObjectTypes.IPhysicalLayoutObject))
            If m IsNot Nothing Then
                DirectCast(vlo, TypeLibrary.LayoutObjectTypes.IPhysicalLayoutObject).MasterId = m.Guid
            End If
        End If
    End Sub

    ''' <summary>
    ''' Works inside the master's own application and closes only the document it created, without
    ''' quitting Visio. Returns False for an invalid master, failed deletion, failed save, an empty
    ''' page or a failed zip step. A failed preview, binary file or layout save is only logged.
    ''' </summary>
    Public Shared Function ConvertMasterToVtl([module] As Master, vtlPath As String, binFilePath As String, previewPath As String, repoProvider As Models.Core.RepositoryProviderService) As Boolean

        If [module] Is Nothing OrElse [module].ID < 1 Then
            Log("given shape is invalid")
            Return False
        End If

        Dim app As Application = [module].Application

        Dim vsdPath As String = IO.Path.ChangeExtension(IO.Path.GetTempFileName(), ".vsd")
        If Not DeleteAssets(vtlPath, vsdPath, binFilePath, previewPath) Then
            Log("deleting assets failed")
            Return False
        End If

        ' The same command as in LayoutItemsToAssets is issued to obtain a fresh active page.
        app.DoCmd(1671)
        Dim drawPage As Page = app.ActivePage

        SetupPage(drawPage)

        Dim sh As Shape = drawPage.Drop([module], 0.0, 0.0)

        Try
            drawPage.ResizeToFitContents()
        Catch ex As Exception
            ' trying to figure out a rare crash 
            ' in this code path
            ' it happens extremely super seldom
        End Try

        ' This is set before Ungroup, so any alert that Ungroup raises is answered without a
        ' dialog.
        app.AlertResponse = 1 ' ALWAYS yes, that is, ignore locked or renamed layers 

        ' After ungrouping, the master's members become top-level shapes, and the loop below
        ' handles each one.
        sh.Ungroup()

        Dim tempBasicLayout = IO.Path.Combine(IO.Path.GetTempPath, Guid.NewGuid.ToString)
        Try
            IO.Directory.CreateDirectory(tempBasicLayout)
        Catch ex As Exception
            Log(ex.ToString)
        End Try
        Dim layoutObjects As New LayoutObjectTypes.BasicLayout(tempBasicLayout)
        layoutObjects.Load()
        For Each sh In app.ActivePage.Shapes
            Dim vo = New visTABLEBasicObject(sh)
            ' Each shape is wrapped and used as the key into the keyed collection to obtain its
            ' layout object. That object's GUID is written to Data1 at the end of the iteration.
            Dim lo As ILayoutObject = DirectCast(layoutObjects.Objects, LayoutObjectTypes.BasicKeyedLayoutObjectCollection)(vo)

            ' Add master Id as an extra, as used in LayoutItemsToAssets
            If TypeOf lo Is IPhysicalLayoutObject Then
                Dim currentMaster = repoProvider.GetMaster(DirectCast(lo, IPhysicalLayoutObject))
                If currentMaster IsNot Nothing Then
                    DirectCast(lo, IPhysicalLayoutObject).MasterId = currentMaster.Guid
                End If
            End If

            ' Remove legacy grouping leftovers from datashapes
            If sh.CellExists("User.Gruppe", VisExistsFlags.visExistsAnywhere) <> 0 Then
                sh.Cells("User.Gruppe").Formula = ""
            End If

            ' Objects of type "Unbekannt" get a Rendermodel file named after Data3 with its
            ' extension replaced. For example, "chair.dwg" becomes "chair.obj". The cast assumes
            ' such objects are PhysicalLayoutObject instances.
            If lo.VistableType = "Unbekannt" Then
                Dim fa As FileAsset = Nothing
                Try
                    fa = New FileAsset(IO.Path.ChangeExtension(sh.Data3, ".obj"), FileAssetTypes.Rendermodel)
                Catch ex As Exception
                    fa = Nothing
                    Log(ex.ToString)
                    Try
                        Log("Data3=" & sh.Data3)
                    Catch

                    End Try
                End Try
                If fa IsNot Nothing Then
                    DirectCast(lo, Model.PhysicalLayoutObject).Files.Add(fa)
                Else
                    Log("Adding file asset failed.")
                End If
            End If

            DeleteLegacyAreaAndText(sh)

            sh.Data1 = lo.Guid.ToString
        Next
        ' save shape to file
        ' first try to create directory where we will save our new shape
        Try
            IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(vsdPath))
        Catch ex As Exception
            Log(ex.ToString)
        End Try
        ' try to save the newly created shape
        Try
            app.ActiveDocument.SaveAs(vsdPath)
        Catch ex As Exception
            Log(ex.ToString)
            Return False
        End Try

        Dim selObj As Selection = app.ActivePage.CreateSelection(VisSelectionTypes.visSelTypeAll, VisSelectMode.visSelModeSkipSuper)

        ' Unlike LayoutItemsToAssets, the preview is exported after grouping here.
        Dim grp As Shape = GroupSelection(selObj)

        If grp Is Nothing Then
            Log(vtlPath & ": sel count=" & selObj.Count)
            Return False
        End If

        Try
            drawPage.Export(previewPath)
        Catch ex As Exception
            Log(ex.ToString)
        End Try

        If Not SaveBin(grp, binFilePath) Then
            Log("shp serialization failed.")
        End If

        ' Marking the document as saved lets Close proceed without a prompt; the drawing was
        ' already written to vsdPath.
        app.ActiveDocument.Saved = True
        app.ActiveDocument.Close()

        Try
            layoutObjects.Save()
        Catch ex As Exception
            Log(ex.ToString)
        End Try

        Dim xmlPath As String = IO.Path.Combine(tempBasicLayout, "LayoutData.v1.xml")
        If IO.File.Exists(xmlPath) Then
            If Not Core.IO.Zip.AddAndReplaceOneEntry(vtlPath, xmlPath, "") Then
                Log("addandreplaceonentry failed for xml file.")
                Return False
            End If
        End If

        Return Core.IO.Zip.AddAndReplaceOneEntry(vtlPath, vsdPath, "")

    End Function

    ''' <summary>
    ''' Only direct sub-shapes whose Data2 is exactly "Flaeche" or "Text" are removed. They are
    ''' collected first because deleting while enumerating shp.Shapes would change the collection
    ''' being walked.
    ''' </summary>
    Private Shared Sub DeleteLegacyAreaAndText(shp As Shape)
        Dim shps As New List(Of Shape)
        If shp.Shapes IsNot Nothing Then
            For Each s As Shape In shp.Shapes
                Dim data2 As String = s.Data2
                If data2 = "Flaeche" OrElse data2 = "Text" Then
                    shps.Add(s)
                End If
            Next
        End If

        For Each legacyShape As Shape In shps
            Try
                ' Each deletion is tried on its own, so one failure does not stop the rest.
                legacyShape.Delete()
            Catch ex As Exception
                Log(ex.ToString)
            End Try
        Next
    End Sub

    ''' <summary>
    ''' With two or more shapes a new group is created, with exactly one shape that shape is
    ''' returned, and with none Nothing is returned. The result's text is cleared, and any failure
    ''' in doing so is ignored.
    ''' </summary>
    Private Shared Function GroupSelection(sel As Selection) As Shape
        Dim grp As Shape = Nothing
        If sel.Count > 1 Then
            grp = sel.Group
        ElseIf sel.Count = 1 Then
            grp = sel.Item(1)
        Else
            Return Nothing
        End If
        Try
            grp.Text = ""
        Catch ex As Exception
        End Try
        Return grp
    End Function

    Private Shared Function SaveBin(group As Shape, binFilePath As String) As Boolean

        ' The shape is wrapped in a WPF DataObject, which is the form the serializer accepts.
        Dim valueObj As New System.Windows.DataObject(group)

        Dim buffer As Byte() = SerializeVisioObject(valueObj, group.Application.TypelibMinorVersion)

        If buffer IsNot Nothing Then
            Try
                IO.File.WriteAllBytes(binFilePath, buffer)
            Catch ex As Exception
                Log(ex.ToString)
                Return False
            End Try
        Else
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Each existing file is deleted in order, and the first failure returns False, leaving later
    ''' files in place. An empty path is never deleted because File.Exists returns False for it;
    ''' VtlsToBin relies on this to clear only the binary file.
    ''' </summary>
    Private Shared Function DeleteAssets(vtlPath As String, vsdPath As String, binFilePath As String, previewPath As String) As Boolean
        If IO.File.Exists(vtlPath) Then
            Try
                IO.File.Delete(vtlPath)
            Catch ex As Exception
                Return False
            End Try
        End If
        If IO.File.Exists(vsdPath) Then
            Try
                IO.File.Delete(vsdPath)
            Catch ex As Exception
                Return False
            End Try
        End If
        If IO.File.Exists(binFilePath) Then
            Try
                IO.File.Delete(binFilePath)
            Catch ex As Exception
                Return False
            End Try
        End If
        If IO.File.Exists(previewPath) Then
            Try
                IO.File.Delete(previewPath)
            Catch ex As Exception
                Return False
            End Try
        End If
        Return True
    End Function

    Private Shared Sub Log(value As String)
        Console.WriteLine(value)
        ' Without an existing logging folder, the log goes to "mtvc.log" relative to the current
        ' directory.
        Dim logpath As String = "mtvc.log"
        If IO.Directory.Exists(Core.PublicSettingsProperty.Settings.LoggingPath) Then
            logpath = IO.Path.Combine(Core.PublicSettingsProperty.Settings.LoggingPath, "mtvc.log")
        End If
        ' Errors while writing the log are swallowed, so logging never throws into the caller.
        Try
            Core.IO.File.WriteTextToFile(logpath, DateTime.Now.ToString & ": " & value & vbNewLine)
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Uses one hidden instance for all masters and rebuilds only the binary file next to each
    ''' archive. Problems with one archive are logged, and the loop moves on to the next.
    ''' </summary>
    Public Shared Sub VtlsToBin(masters As List(Of TypeLibrary.Models.IMaster))
        Dim app = New InvisibleApp
        Dim paths As New List(Of String)
        For Each m In masters
            ' Each master's VisioBinaryData asset path is resolved against its BasePath. That path
            ' is then treated as the source archive.
            paths.Add(IO.Path.Combine(DirectCast(m, TypeLibrary.Models.Master).BasePath, TypeLibrary.Primitives.FileAsset.GetAsset(m, TypeLibrary.Primitives.FileAssetTypes.VisioBinaryData).Path))
        Next
        Dim sw As New Stopwatch()


        For Each sourcevtlPath As String In paths
            sw.Restart()
            Log("processing " & sourcevtlPath)
            If Not IO.File.Exists(sourcevtlPath) Then
                Log("vtl not found: " & sourcevtlPath)
                Continue For
            End If
            ' As in LayoutItemsToAssets, the binary file name follows the running instance's
            ' version.
            Dim binPath As String = IO.Path.Combine(IO.Path.GetDirectoryName(sourcevtlPath), Models.Core.DataObjectSerializer.VisioAssetFileName(app.TypelibMinorVersion))

            If Not DeleteAssets("", "", binPath, "") Then
                Log("deleting assets failed")
                Continue For
            End If

            Dim vtlContent = Core.IO.Zip.ContentList(sourcevtlPath)
            Dim vsdPath As String = IO.Path.ChangeExtension(IO.Path.GetTempFileName(), ".vsd")

            ' iterate over content files
            For Each content In vtlContent
                ' The extension check ignores case. The first .vsd entry that extracts
                ' successfully is written to the temp path and ends the search. If extraction
                ' fails, the loop tries the next entries.
                If IO.Path.GetExtension(content).ToLower = ".vsd" Then
                    ' save visio file
                    If Core.IO.Zip.DecompressOneEntry(sourcevtlPath, IO.Path.GetDirectoryName(vsdPath), content, IO.Path.GetFileName(vsdPath)) Then
                        Exit For
                    Else
                        Log("unable to unzip vsd")
                        Continue For
                    End If
                End If
            Next


            If Not IO.File.Exists(vsdPath) Then
                Log("no vsd found")
                Continue For
            End If

            ' The copy is opened read-only, unlisted and with macros disabled. Only the first page
            ' is used.
            Dim d As Document = app.Documents.OpenEx(vsdPath, VisOpenSaveArgs.visOpenRO Or VisOpenSaveArgs.visOpenDontList Or VisOpenSaveArgs.visOpenMacrosDisabled)

            Dim p As Page = d.Pages(1)
            ' Pages with only one shape are skipped here, even though GroupSelection would accept
            ' a single shape.
            If p.Shapes.Count <= 1 Then
                Log("shapes <=1")
                Continue For
            End If

            Dim grp = GroupSelection(p.CreateSelection(VisSelectionTypes.visSelTypeAll, VisSelectMode.visSelModeSkipSuper))

            If grp Is Nothing Then
                Log("building group failed")
                Continue For
            End If

            If Not SaveBin(grp, binPath) Then
                Log("save bin failed")
            Else
                Log("done within " & sw.ElapsedMilliseconds & " ms")
            End If
            p = Nothing

            ' Marking the document as saved lets it close without a save prompt before the next
            ' archive is processed.
            d.Saved = True
            d.Close()
        Next
        ' As in QuitApp, documents are closed without saving when the instance quits.
        app.AlertResponse = 7
        app.Quit()
    End Sub

End Class
