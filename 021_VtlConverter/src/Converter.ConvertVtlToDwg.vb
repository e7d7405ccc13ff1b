' Converts a zipped layout file into a DWG drawing and a repackaged .vtlx archive. The layout XML
' is read with the current loader, falling back to a DataContract reader over LegacyXmlReader when
' that loader throws. Physical objects are then sorted into those needing geometry conversion,
' those with a reusable 2D asset file and those without files. Block conversion through the single
' .vsd in the output folder fills node, edge, dimension, layer and font-size collections, which
' later steps turn into blocks and references in one in-memory model before the DWG is saved. Only
' objects held in ValidLayoutObjects, plus nodes and edges, reach the new layout XML, and the
' output folder is then filtered and zipped.
Imports devDept.Eyeshot
Imports devDept.Eyeshot.Entities
Imports devDept.Eyeshot.Translators
Imports Valvato.Core
Imports Valvato.Vistable.Model
Imports Valvato.Vistable.Models.Core
Imports Valvato.Vistable.TypeLibrary
Imports Valvato.Vistable.TypeLibrary.LayoutDocument
Imports Valvato.Vistable.TypeLibrary.LayoutObjectTypes
Imports Valvato.Vistable.TypeLibrary.Models
Imports Valvato.Vistable.TypeLibrary.Primitives
Imports System.Drawing
Imports System.IO
Imports System.Linq
Imports System.Runtime.Serialization
Imports System.Text.RegularExpressions
Imports System.Windows.Media.Media3D
Imports System.Xml
Imports VtlConverter.MigrateLayoutObjectsTo29MDI

Partial Public Class Converter


    ''' <summary>
    ''' Runs the whole conversion in a fixed order, reporting progress from 5 to 100; most failures
    ''' call FailWithCode(1, ...) and return, so each later step assumes the earlier ones succeeded.
    ''' md may be Nothing, in which case the format version handed to block conversion is 0.0.0.
    ''' </summary>
    Public Sub ConvertVtlToDwg(vtl As String, dwg As String, outputdir As String, ignoreVersion As Boolean, repoProvider As RepositoryProviderService, md As LayoutDocument.IMetaData, batchMode As Boolean)

        Log("ignoreVersion=" & CStr(ignoreVersion))
        ' ValidLayoutObjects is shared state filled by the later conversion steps; clearing it
        ' keeps objects from an earlier run out of this output.
        ValidLayoutObjects.Clear()
        _IsBatchMode = batchMode

        Dim blockBuilder As New BlockBuilderService()

        ' Delete output DWG file, if it exists
        Try
            ' Any error here is swallowed, so conversion continues even if the old DWG could not
            ' be removed.
            File.Delete(dwg)
        Catch ex As Exception
        End Try

        ' Size in megabytes as a Double, e.g. a 3,145,728-byte file gives 3.
        _VtlFileSizeMB = New FileInfo(vtl).Length / 1024 / 1024

        ' Load layout data
        Dim layoutXml As String = Valvato.Core.IO.Zip.ReadContent(vtl, "LayoutData.v1.xml")
        ' Empty or whitespace-only entry text is taken to mean a structure older than 2.4 and ends
        ' the run with code 1.
        If layoutXml.Trim.Length = 0 Then
            Log("Failed. Unable to read layout object collection. Structural version detection result: < 2.4")
            FailWithCode(1, outputdir, False)

            Return
        End If

        ' Try reading the current layoutdto structure
        Dim layout As New LayoutDTO("")
        Dim errorMsg As String = ""
        ConvertLegacyObjectTypes(layoutXml)
        Dim readWithLegacyXmlReader As Boolean = False

        ' This will throw an exception for anything below vtlversion 2.6
        Try
            ' Errors that the loader reports without throwing come back in errorMsg and are
            ' checked after the fallback block.
            layout.LoadFromString(layoutXml, errorMsg)
        Catch ex As Exception
            readWithLegacyXmlReader = True
            Log(ex.Message)
            ' If the version is smaller than 2.6, we expect the version specific dtos to still work
            Using sr As New StringReader(layoutXml)
                Log("Structural version detection result: < 2.6, using legacy xml reader")
                ' Here we try it the old way, for readers up to VtlVersion 2.4
                Dim serializer As New DataContractSerializer(GetType(LayoutDTO), Nothing, Integer.MaxValue, False, True, Nothing)
                Dim baseReader = XmlReader.Create(sr)
                Dim legacyXmlReader As New LegacyXmlReader(baseReader)
                layout = serializer.ReadObject(legacyXmlReader)
                sr.Close()
            End Using
        End Try

        If Not readWithLegacyXmlReader Then
            Log("Structural version detection result: >= 2.6")
        End If

        ' A non-empty message fails the run even though a layout object was produced.
        If (Not String.IsNullOrWhiteSpace(errorMsg)) Then
            Log(errorMsg)
            FailWithCode(1, outputdir, False)
            Return
        End If

        ReportProgress(5)
        ' Maps an object GUID to its asset path, or to a fresh random GUID string when geometry
        ' must be extracted; values act as group keys for conversion below.
        Dim modelIdToPathMap As New Dictionary(Of Guid, String)
        ' Objects whose 2D file exists and whose master has a positive ModelsId; their files are
        ' written as blocks directly instead of being converted.
        Dim filePathsExisting As New Dictionary(Of Guid, String)
        ' Keyed by the lower-cased .wrl path, listing every object GUID that shares that geometry.
        Dim foldersContainingLegacyPrimitives As New Dictionary(Of String, List(Of Guid))

        ' Report progress
        ReportProgress(10)

        ' Extract objects which reference model asset files
        Dim refToModel2dAssets As New Dictionary(Of Guid, PhysicalLayoutObject)
        ' Objects with no file assets; they join the block-reference pass only after block
        ' writing.
        Dim physObjGuidToPhysObj As New Dictionary(Of Guid, IPhysicalLayoutObject)
        Dim listOfTempFiles As New List(Of String)

        ' assemble the information needed for caching of data which is either stored in asset files or singular files like headerlogo
        For Each po In layout.Objects.OfType(Of PhysicalLayoutObject)
            ' These types are not collected here; the primitive and polygon passes further down
            ' draw them from the layout objects directly.
            Select Case po.VistableType
                Case "Flaeche", "Kreis", "Polygon"
                    Continue For
            End Select

            Dim path = Get2DAssetFile(repoProvider, po)
            ' With a Model2d_v1 asset present, a .dxf path is discarded so the object takes the
            ' geometry extraction branch.
            If (FileAsset.GetAsset(po, FileAssetTypes.Model2d_v1) IsNot Nothing) AndAlso System.IO.Path.GetExtension(path).ToLower = ".dxf" Then
                path = ""
            End If

            ' Outcomes: no usable path leads to extraction, a path whose file is missing is queued
            ' for conversion under that path, and an existing file is reused when a master with
            ' positive ModelsId is found or converted otherwise.
            If String.IsNullOrWhiteSpace(path) Then
                Log("unable to find asset 2d file path, extracting geometry: " & po.AsNamedType.Name)
                If po.VistableType = "External" Then
                    If Not modelIdToPathMap.ContainsKey(po.Guid) Then
                        ' A random value is unique, so this object forms its own group when the
                        ' map is grouped by value.
                        modelIdToPathMap.Add(po.Guid, Guid.NewGuid().ToString)
                    End If
                Else

                    ' bei neuen assets schauen, ob reale Dateien vorhanden waren
                    If po.Files.Count = 0 Then
                        Log("WARNING object without file asset, name=" & po.AsNamedType.Name & " type=" & po.VistableType)
                        ' dict und key als lookup für static symbole hinzufügen, wenn das objekt keine files hat
                        physObjGuidToPhysObj.Add(po.Guid, po)
                        Continue For
                    End If

                    ' wenn es kein Wrl file gibt --> Objekt auch rendern
                    Dim wrlasset = po.Files.Where(Function(fa) fa.FileExtension.ToLower = ".wrl").FirstOrDefault()
                    If wrlasset Is Nothing Then
                        If Not modelIdToPathMap.ContainsKey(po.Guid) Then
                            modelIdToPathMap.Add(po.Guid, Guid.NewGuid().ToString)
                        End If
                    Else
                        ' Group files belonging to the same model asset (expecting .gr1, .ef1 and .wrl files)
                        Dim file As String = wrlasset.Path.ToLower
                        ' Only the first object for a given .wrl path gets a conversion entry;
                        ' later ones are just appended to its list, e.g. three objects sharing a
                        ' path yield one map entry and a list of three GUIDs.
                        If Not foldersContainingLegacyPrimitives.ContainsKey(file) Then
                            modelIdToPathMap.Add(po.Guid, Guid.NewGuid().ToString)
                            ' Group the geometry files of the asset in the asset's master folder
                            Dim guidsInFolder As New List(Of Guid)
                            guidsInFolder.Add(po.Guid)
                            foldersContainingLegacyPrimitives.Add(file, guidsInFolder)
                        Else
                            Dim otherGuidsInFolder = foldersContainingLegacyPrimitives(file)
                            If Not otherGuidsInFolder.Contains(po.Guid) Then
                                otherGuidsInFolder.Add(po.Guid)
                            End If
                            ' Keep updated list for next invocation
                            foldersContainingLegacyPrimitives.Remove(file)
                            foldersContainingLegacyPrimitives.Add(file, otherGuidsInFolder)
                        End If
                    End If
                End If
            ElseIf Not System.IO.File.Exists(path) Then
                ' The path doubles as the group key, so objects pointing to the same missing file
                ' are converted once.
                If Not modelIdToPathMap.ContainsKey(po.Guid) Then
                    modelIdToPathMap.Add(po.Guid, path)
                End If
            Else
                Dim master = repoProvider.GetMaster(po)

                ' restore loading from master file when master is found
                If master IsNot Nothing AndAlso master.ModelsId > 0 Then
                    If Not filePathsExisting.ContainsKey(po.Guid) Then
                        ' The object's files are replaced with the master's before its path is
                        ' recorded.
                        po.Files = master.Files

                        ' A copy under VttAppDataPath\assets with the same relative part is
                        ' preferred when it exists, e.g. repo root C:\repo\ and path
                        ' C:\repo\x\a.dwg give VttAppDataPath\assets\x\a.dwg.
                        If path.StartsWith(PublicSettingsProperty.Settings.LocalModelRepoPath) Then
                            Dim modelAssetFolder = path.Substring(PublicSettingsProperty.Settings.LocalModelRepoPath.Length)
                            Dim newPath = System.IO.Path.Combine(PublicSettingsProperty.Settings.VttAppDataPath, "assets", modelAssetFolder)
                            If System.IO.File.Exists(newPath) Then
                                If Not listOfTempFiles.Contains(newPath) Then
                                    listOfTempFiles.Add(newPath)
                                    Log("Prefering existing file asset from assets: " & newPath)
                                End If
                                path = newPath
                            End If
                        End If

                        filePathsExisting.Add(po.Guid, path)
                    End If
                Else
                    If Not modelIdToPathMap.ContainsKey(po.Guid) Then
                        modelIdToPathMap.Add(po.Guid, path)
                    End If
                End If
            End If
            ' Every object that gets past the early exits, whichever branch it took, is queued for
            ' a block reference.
            refToModel2dAssets.Add(po.Guid, po)
        Next
        Dim idxModelsToConvert As New List(Of Guid)
        ' Keeps one GUID per distinct map value, e.g. A and B mapped to p.dwg and C mapped to a
        ' random string give [A, C].
        For Each modelGroup In modelIdToPathMap.GroupBy(Function(s) s.Value).ToList()
            idxModelsToConvert.Add(modelGroup.First().Key)
        Next

        'Die dwg (die hier erzeugt wird) importiert das Modell aus dwg und die Native, die schon in den assets vorhanden ist
        Dim vsdFile As String = ""
        Dim vsdFiles As String() = Directory.GetFiles(outputdir, "*.vsd")
        ' Zero or several .vsd files throw instead of failing with a code.
        If vsdFiles Is Nothing OrElse vsdFiles.Count <> 1 Then
            Throw New InvalidOperationException("vsd not found")
        End If
        vsdFile = vsdFiles.First()

        ' These collections are filled by VisioWriteBlocksAndConvertLegacyObjects and consumed by
        ' the drawing and output steps.
        Dim inkList As New List(Of List(Of Position))
        Dim nodes As New List(Of INode)
        Dim edges As New List(Of IEdge)
        Dim dimensions As New Dictionary(Of Guid, LinearDim)
        Dim layers As New List(Of ILayer)
        Dim fontSizes As New Dictionary(Of Guid, Double)
        ReportProgress(15)
        Dim dxfObjects As New Dictionary(Of Guid, IDxfObject)
        Dim extractedDwgFiles As New List(Of String)

        Dim dtoFormatVersion As New Version(0, 0, 0)

        If md IsNot Nothing Then
            ' A version string that Version cannot parse throws here, outside any handler.
            dtoFormatVersion = New Version(md.Version.VersionString)
        End If

        Try
            ' Returns the DWG files it wrote, which MergeBlocks imports into the model.
            extractedDwgFiles =
                VisioWriteBlocksAndConvertLegacyObjects(dtoFormatVersion, outputdir, vsdFile, idxModelsToConvert, dwg, inkList, nodes, edges, dimensions, layers, layout.Objects, ignoreVersion, dxfObjects, physObjGuidToPhysObj, fontSizes)

        Catch ex As Exception
            Log(ex.ToString())
            FailWithCode(1, outputdir, False)
            Return
        End Try

        ' The single in-memory model that receives every block and reference until SaveDwg writes
        ' it.
        Dim layoutDocumentGroup As New devDept.Eyeshot.Model

        layoutDocumentGroup.InitializeViewports()

        layoutDocumentGroup.Unlock("YOUR-EYESHOT-LICENSE-KEY")

        ' Failure to create the control is only logged and conversion continues.
        Try
            'Wird benötigt um auf den gleichen techn Stand zu kommen wie in der UI. Alternative Lösung: 2D File von DWG laden und auf 3D warten
            layoutDocumentGroup.CreateControl()
        Catch ex As Exception
            Log(ex.ToString())
        End Try

        ReportProgress(20)

        Dim processedLayersList As New List(Of String)
        ' processedLayersList is filled here and passed to SaveDwg later.
        MergeBlocks(blockBuilder, layoutDocumentGroup, extractedDwgFiles, processedLayersList, outputdir)
        ReportProgress(25)

        RestoreDxfObjects(dxfObjects, outputdir, blockBuilder, layoutDocumentGroup)
        ReportProgress(35)
        WriteBlocksForExistingFiles(filePathsExisting, layoutDocumentGroup, blockBuilder)
        ReportProgress(40)
        AddAndReturnESLayer(layoutDocumentGroup, "valvato_vistable_safety")

        ' File-less objects join the reference pass only now, mapped to their own GUID string, so
        ' no conversion was attempted for them.
        For Each otherObj In physObjGuidToPhysObj
            refToModel2dAssets.Add(otherObj.Key, DirectCast(otherObj.Value, PhysicalLayoutObject))
            modelIdToPathMap.Add(otherObj.Key, otherObj.Key.ToString())
        Next

        CreateBlockRefsForPhysicalObjects(refToModel2dAssets, modelIdToPathMap, filePathsExisting, foldersContainingLegacyPrimitives, layoutDocumentGroup, blockBuilder)

        ReportProgress(45)
        CreateBlockRefsForPrimitives(layout.Objects.OfType(Of PhysicalLayoutObject).Where(Function(lo) lo.VistableType = "Flaeche" OrElse lo.VistableType = "Kreis"), layoutDocumentGroup)

        ReportProgress(50)
        CreateBlockRefsForNgons(layout.Objects.OfType(Of PhysicalLayoutObject).Where(Function(lo) lo.VistableType = "Polygon"), layoutDocumentGroup)

        ReportProgress(55)
        ' Font sizes collected during block conversion are applied to the text blocks.
        CreateBlockRefsForTexts(layout.Objects.OfType(Of TextField), layoutDocumentGroup, blockBuilder, fontSizes)

        ReportProgress(60)

        DrawDimensionings(layoutDocumentGroup, dimensions)

        ReportProgress(70)
        ReportProgress(75)

        Log("valid layout objects: " & ValidLayoutObjects.Count)
        ' Every input object missing from ValidLayoutObjects is logged as removed; Except uses
        ' default equality.
        Dim removedLayoutObjects = layout.Objects.Except(ValidLayoutObjects.Values)
        For Each removedLO In removedLayoutObjects
            Dim removeMessage = "invalid and removed layout object: " & removedLO.Guid.ToString & " type=" & removedLO.VistableType & " "
            If TypeOf removedLO Is INamedType Then
                removeMessage &= removedLO.AsNamedType.Name
            End If
            Log(removeMessage)
        Next

        Dim layoutFilePath As String = Path.Combine(outputdir, "LayoutData.v1.xml")
        ' The output DTO is built fresh from the valid objects plus nodes and edges, not from the
        ' loaded layout.
        Dim dtoForOutput As New LayoutDTO(layoutFilePath)

        For Each validLayoutObject In ValidLayoutObjects.Values
            dtoForOutput.Objects.Add(validLayoutObject)
        Next

        For Each validLayoutObject In nodes
            dtoForOutput.Objects.Add(validLayoutObject)
        Next

        For Each validLayoutObject In edges
            dtoForOutput.Objects.Add(validLayoutObject)
        Next

        CleanUpFileAssets(dtoForOutput.Objects)

        ResetHeadOfGroup(dtoForOutput.Objects)

        RemoveNullValues(dtoForOutput.Objects)


        ReportProgress(80)

        Try
            ' SaveDwg receives the cleaned output objects together with the collected layers.
            Me.SaveDwg(layoutDocumentGroup, dwg, layers, processedLayersList, dtoForOutput.Objects, outputdir)
        Catch ex As Exception
            Log(ex.ToString())
            FailWithCode(1, outputdir, False)
            Return
        End Try

        Log("saving final layout file: " & layoutFilePath)

        ' Saving overwrites the file; an existing one is only reported.
        If File.Exists(layoutFilePath) Then
            Log("Warning: overwriting existing file " & layoutFilePath)
        End If

        Try
            dtoForOutput.Save()
        Catch ex As Exception
            Log(ex.ToString)
            FailWithCode(1, outputdir, False)
            Return
        End Try

        ReportProgress(90)

        FixResourceGuids(layout, outputdir)

        Dim sLayoutXml As String = Valvato.Core.IO.File.ReadTextFile(layoutFilePath, Nothing)
        ' Plain text replace on the closing tag renames every object of type External in the saved
        ' file.
        sLayoutXml = sLayoutXml.Replace("External</VistableType>", "Unbekannt</VistableType>")
        Valvato.Core.IO.File.WriteTextFile(layoutFilePath, sLayoutXml, Nothing)

        ' Both conversions work on files in the output folder, so they run after the layout XML is
        ' final.
        ConvertToNewLEData(outputdir, ValidLayoutObjects.Values.ToList, ignoreVersion)
        ConvertToNewFfpData(outputdir)

        WritePartialLog(outputdir)

        Dim filesToZip As List(Of String) = Directory.GetFiles(outputdir, "*", SearchOption.AllDirectories).ToList()

        ReportProgress(95)

        ' Drops from the archive: files under masters\ whose parent folder name, parsed as a GUID
        ' and throwing if it is not one, matches no valid image or DXF object RootMasterId, every
        ' .vsd and .wrl, and a preview.jpg that IsBlack reports as black.
        filesToZip.RemoveAll(
        Function(file As String)
            If file.Contains("masters\") Then
                Dim masterFolderIdString As String = Directory.GetParent(file).Name
                Dim masterFolderId As Guid = Guid.Parse(masterFolderIdString)

                Dim image As IImage = ValidLayoutObjects.Values.OfType(Of IImage).Where(Function(i As IImage) i.RootMasterId = masterFolderId).FirstOrDefault()
                Dim dxfObject As IDxfObject = ValidLayoutObjects.Values.OfType(Of IDxfObject).Where(Function(i As IDxfObject) i.RootMasterId = masterFolderId).FirstOrDefault()
                Return image Is Nothing AndAlso dxfObject Is Nothing
            Else
                Select Case System.IO.Path.GetExtension(file).ToLower
                    Case ".vsd", ".wrl"
                        Return True
                    Case Else
                        If System.IO.Path.GetFileName(file) = "preview.jpg" Then
                            ' Using disposes the bitmap before zipping, so the file is not left
                            ' open.
                            Using previewBitmap As New Bitmap(file)
                                Return IsBlack(previewBitmap)
                            End Using
                        End If
                        Return False
                End Select
            End If
        End Function)
        ' A parallel list with outputdir for every kept file, passed to the zip helper with the
        ' files.
        Dim directoriesToZip As New List(Of String)
        For Each file In filesToZip
            directoriesToZip.Add(outputdir)
        Next

        ' The archive is written next to the input with its extension changed to .vtlx.
        Dim vtlFilePath = System.IO.Path.Combine(System.IO.Path.GetDirectoryName(vtl), Path.ChangeExtension(vtl, ".vtlx"))

        If File.Exists(vtlFilePath) Then
            Try
                ' An existing archive is copied to .bak first, overwriting an older backup; copy
                ' errors are ignored.
                File.Copy(vtlFilePath, vtlFilePath + ".bak", True)
            Catch ex As Exception

            End Try
        End If

        ' A False result from zipping fails the run with code 1.
        If Not Valvato.Core.IO.Zip.ZipFiles(filesToZip, Path.GetFileName(vtlFilePath), Path.GetDirectoryName(vtlFilePath), directoriesToZip) Then
            Log("error compressing vtlx")
            FailWithCode(1, outputdir, False)
            Return
        End If

        Log(vtlFilePath & " written")


        ReportProgress(100)

    End Sub
End Class
