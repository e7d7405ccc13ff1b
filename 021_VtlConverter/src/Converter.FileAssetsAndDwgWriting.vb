' Checks background layout objects against the files already present under an output directory,
' converting WRL line data to DXF with Eyeshot where needed and rewriting image files from Visio
' shape data, then rasterizes the shapes of physical objects that have no file asset into JPG
' images. Objects that pass are handed to AddToValidLayoutObjects. The two dictionaries are shared
' with the caller: DXF objects whose file is missing are added to restoreDxfFromShape, and
' physical objects that got an image are removed from physicalWithoutAsset. Every asset path here
' is built with GetAssetFileName from the output dir, master id and file name, so the lookups in
' the directory listing rely on it returning the same full paths as Directory.GetFiles. A second
' routine tidies an Eyeshot model's blocks, checks it with CheckSync and writes an AutoCAD 2004
' DWG, calling FailWithCode when either step fails.
Imports System.Windows.Shapes
Imports DXF
Imports Microsoft.Office.Interop
Imports devDept
Imports Valvato.Vistable
Imports Valvato.Vistable.TypeLibrary
Imports Valvato.Vistable.TypeLibrary.LayoutObjectTypes
Imports Valvato.Vistable.TypeLibrary.Primitives

Partial Public Class Converter

    ''' <summary>
    ''' Works in two passes, first over the background objects and then over physicalWithoutAsset,
    ''' and may rewrite fa.Path on the file assets it inspects.
    ''' </summary>
    Private Sub ValidateFileAssets(page As Visio.Page, outputdir As String, backgroundobjects As IEnumerable(Of ILayoutObject), restoreDxfFromShape As Dictionary(Of Guid, IDxfObject), physicalWithoutAsset As Dictionary(Of Guid, IPhysicalLayoutObject))
        ' some file extensions/formats can require extra handling

        Dim allfiles = System.IO.Directory.GetFiles(outputdir, "*", System.IO.SearchOption.AllDirectories).ToList

        ' allfiles is a snapshot of the output tree taken once; DXF files written during the loop
        ' are appended to it so the existence checks further down still find them.
        For Each backgroundobject In backgroundobjects
            ' masterId stays Empty for VistableTypes other than Dxf and Image, and those objects
            ' pass the Select unchecked and are added as valid.
            Dim masterId As Guid = Guid.Empty

            ' ignoring every file but the first
            Dim fa = DirectCast(backgroundobject, IFileAssetType).Files.FirstOrDefault(Function(f As IFileAsset) f.Path.Trim.Length > 0)
            ' Only the first asset whose path is not blank is used; an object whose assets are
            ' empty or all blank is skipped.
            If fa Is Nothing Then
                Log("skipping background object without any file asset: " & backgroundobject.Guid.ToString)
                Continue For
            End If

            Select Case backgroundobject.VistableType
                Case "Dxf"
                    masterId = DirectCast(backgroundobject, Valvato.Vistable.Model.DxfObject).MasterId
                    If masterId = Guid.Empty Then
                        Log("skipping dxf without master id: " & backgroundobject.Guid.ToString)
                        Continue For
                    End If
                    ' The extension is compared in lower case, so ".DXF" counts as DXF; any other
                    ' non-WRL extension leaves gotDxf False and the object is skipped.
                    If Not fa.FileExtension.ToLower = ".dxf" Then
                        Dim gotDxf As Boolean = False
                        ' check if there is a dxf from wrl, if no wrl exists, skip this object
                        If fa.FileExtension.ToLower = ".wrl" Then
                            ' For a path "hall.wrl" this gives "hall.dxf";
                            ' GetFileNameWithoutExtension drops any directory part.
                            Dim newdxfname = $"{System.IO.Path.GetFileNameWithoutExtension(fa.Path)}.dxf"
                            ' When the DXF already exists, the asset is only repointed if the WRL
                            ' is also present; otherwise gotDxf stays False.
                            If allfiles.Contains(GetAssetFileName(outputdir, masterId, newdxfname)) Then
                                ' already got dxf
                                If allfiles.Contains(GetAssetFileName(outputdir, masterId, fa.Path)) Then
                                    ' dxf was extracted from WRL prior
                                    fa.Path = newdxfname
                                    gotDxf = True
                                End If
                            ElseIf allfiles.Contains(GetAssetFileName(outputdir, masterId, fa.Path)) Then
                                ' do WRL -> DXF conversion here
                                Dim parser As New WRL2Parser
                                Dim layerset As LayerSetOfWrl = Nothing
                                Dim problem As String = ""
                                Try
                                    ' Parse errors are caught and only their message is kept for
                                    ' the failure log below.
                                    layerset = parser.ParseWRLFile(GetAssetFileName(outputdir, masterId, fa.Path))
                                Catch ex As Exception
                                    problem = ex.Message
                                End Try
                                ' A parsed result with zero layers is treated the same as a parse
                                ' failure.
                                If layerset IsNot Nothing AndAlso layerset.LayerCount > 0 Then
                                    Log($"{fa.Path} extracted: {layerset.LayerCount} layers, {layerset.LineCount} lines")
                                    ' write dxf
                                    Dim model As New devDept.Eyeshot.Model
                                    Dim lines As New List(Of devDept.Eyeshot.Entities.Entity)
                                    For Each layer In layerset.Layers
                                        ' ensure color not white (visible in ui)
                                        If layer.Color.R = 255 AndAlso layer.Color.G = 255 AndAlso layer.Color.B = 255 Then
                                            layer.Color = Drawing.Color.Black
                                        End If
                                        ' If a layer name repeats, the first layer's color is the
                                        ' one stored in the model, while the later layer's lines
                                        ' still go onto it.
                                        If Not model.Layers.Contains(layer.Name) Then
                                            Dim eslayer = New devDept.Eyeshot.Layer(layer.Name, layer.Color)
                                            model.Layers.Add(eslayer)
                                        End If
                                        For Each wrlline In layer.Lines
                                            ' Coordinates are scaled by 1000 with Y negated, so a
                                            ' WRL point (1.5, 2) becomes (1500, -2000) in the XY
                                            ' plane.
                                            Dim esline As New devDept.Eyeshot.Entities.Line(New devDept.Geometry.Point3D(wrlline.X1 * 1000, -wrlline.Y1 * 1000), New devDept.Geometry.Point3D(wrlline.X2 * 1000, -wrlline.Y2 * 1000))
                                            ' Lines take their color from their layer.
                                            esline.ColorMethod = devDept.Eyeshot.Entities.colorMethodType.byLayer
                                            esline.LayerName = layer.Name

                                            lines.Add(esline)
                                        Next
                                    Next
                                    model.Entities.AddRange(lines)
                                    model.Entities.Regen()
                                    Dim dxffilename = GetAssetFileName(outputdir, masterId, System.IO.Path.ChangeExtension(fa.Path, ".dxf"))
                                    ' Writer exceptions are swallowed; success is judged only by
                                    ' whether the file exists afterwards.
                                    Dim dxfwriter As New devDept.Eyeshot.Translators.WriteAutodesk(New devDept.Eyeshot.Translators.WriteAutodeskParams(model), dxffilename)
                                    Try
                                        dxfwriter.DoWork()
                                    Catch ex As Exception
                                        ' bail
                                    End Try
                                    If System.IO.File.Exists(dxffilename) Then
                                        ' Adding the new file lets the existence check below pass
                                        ' for this object.
                                        allfiles.Add(dxffilename)
                                        ' The asset now holds the bare file name of the DXF,
                                        ' without any directory part.
                                        fa.Path = System.IO.Path.GetFileName(dxffilename)
                                        gotDxf = True
                                    End If
                                Else
                                    Log("wrl parser failed: " & backgroundobject.Guid.ToString & ":" & fa.Path & " : " & problem)
                                End If
                            End If
                        End If
                        ' Also reached for a WRL asset when neither the DXF nor the WRL file is in
                        ' the listing.
                        If Not gotDxf Then
                            Log("skipping dxf object with non-dxf file asset: " & backgroundobject.Guid.ToString & ": " & fa.Path)
                            Continue For
                        End If
                    End If
                    ' there is a dxf fileasset, check it exists
                    If Not allfiles.Contains(GetAssetFileName(outputdir, masterId, fa.Path)) Then
                        ' if it has a shape with an image, try save the image as dxf
                        Log("trying restore of dxf object without file asset: " & backgroundobject.Guid.ToString & " file not found: " & fa.Path)
                        ' Dictionary.Add throws if the same guid is queued twice; the object is
                        ' not marked valid here and is left to the caller.
                        restoreDxfFromShape.Add(backgroundobject.Guid, DirectCast(backgroundobject, IDxfObject))
                        Continue For
                    End If

                Case "Image"
                    masterId = DirectCast(backgroundobject, Valvato.Vistable.Model.Image).MasterId
                    If masterId = Guid.Empty Then
                        Log("skipping image without master id: " & backgroundobject.Guid.ToString)
                        Continue For
                    End If
                    ' An image file must already exist on disk, since the extraction below
                    ' overwrites it rather than creating it.
                    If Not allfiles.Contains(GetAssetFileName(outputdir, masterId, fa.Path)) Then
                        Log("skipping image object without file asset: " & backgroundobject.Guid.ToString & " file not found: " & fa.Path)
                        Continue For
                    End If
                    ' write the image file asset from the shape data, e.g. it might be held in a ole shape
                    Dim imagepath = GetAssetFileName(outputdir, masterId, fa.Path)
                    If System.IO.File.Exists(imagepath) Then
                        ' check if asset is ole and extract
                        Dim shp As Microsoft.Office.Interop.Visio.Shape = Nothing
                        Try
                            ' Shapes are found by the name "{GUID}" in upper case; a failed lookup
                            ' skips the object, so it is never marked valid.
                            shp = page.Shapes.Item("{" & backgroundobject.Guid.ToString.ToUpper & "}")
                        Catch ex As Exception
                            Log("skipping image extraction, shp not found: " & backgroundobject.Guid.ToString)
                            Continue For
                        End Try
                        If shp IsNot Nothing Then
                            ' Group shapes keep the existing file; for other shapes ForeignData
                            ' must be a byte array, and a failed write skips the object.
                            If shp.Type <> Visio.VisShapeTypes.visTypeGroup Then
                                Try
                                    IO.File.WriteAllBytes(imagepath, DirectCast(shp.ForeignData, Byte()))
                                    Log("image extraction done: " & backgroundobject.Guid.ToString & " " & imagepath)
                                Catch ex As Exception
                                    Log("image extraction failed: " & backgroundobject.Guid.ToString & " " & ex.ToString)
                                    Continue For
                                End Try
                            End If
                        End If
                    End If


            End Select
            ' Reached by every object not skipped by a Continue For above.
            AddToValidLayoutObjects(backgroundobject)
        Next

        ' add pixmaps where FXO had only shape images and no file assets
        Dim toRemove As New List(Of Guid)
        ' Second pass: physical objects that have a shape image but no file asset are exported as
        ' images.
        For Each item In physicalWithoutAsset
            Dim shp As Microsoft.Office.Interop.Visio.Shape = Nothing
            Try
                ' A failed lookup is swallowed and leaves shp as Nothing, which the next check
                ' skips.
                shp = page.Shapes.Item("{" & item.Key.ToString.ToUpper & "}")
            Catch ex As Exception

            End Try
            If shp Is Nothing Then
                ' id not found on page
                Continue For
            End If

            ' prepare file to make rasterexport = jpg for pixmaps in emf/foreigndata
            Dim rasterFileName As String = ""
            ' Only these three foreign types are rasterized; any other type is logged and the
            ' entry stays in physicalWithoutAsset.
            Select Case shp.ForeignType
                Case -32256, 16, 32
                    rasterFileName = $"{item.Key.ToString}.jpg"
                Case Else
                    Log("extract as image: not supported type: " & item.Value.AsNamedType.Name &
                        " type=" & CStr(shp.ForeignType))
                    Continue For
            End Select

            ' dummy to prepare path for target file
            item.Value.MasterId = Guid.NewGuid
            ' The fresh MasterId is written onto the physical object itself and stays there even
            ' if the export below fails.
            Dim imagepath As String = GetAssetFileName(outputdir, item.Value.AsPhysicalLayoutObject.MasterId, rasterFileName)
            Try
                ' Creates the target folder so the export has somewhere to write.
                IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(imagepath))
                ' clear rotation
                Dim angle = shp.Cells("angle").ResultIU
                shp.Cells("angle").ResultIUForce = 0
                ' option large
                shp.Application.Settings.SetRasterExportResolution(Visio.VisRasterExportResolution.visRasterUseCustomResolution, 96, 96, Visio.VisRasterExportResolutionUnits.visRasterPixelsPerInch)
                shp.Application.Settings.RasterExportQuality = 100
                ' The longer side gets 1024 pixels and the other is scaled to keep proportions:
                ' Width 4 and Length 2 give 1024x512, Width 2 and Length 4 give 512x1024, equal
                ' sides give 1024x1024.
                Dim rasterWidth As Integer = 1024
                Dim rasterHeigth As Integer = 1024
                ' large util
                If item.Value.Width > item.Value.Length Then
                    ' rasterWidth default
                    rasterHeigth = CInt((rasterWidth / item.Value.Width) * item.Value.Length)
                Else
                    ' rasterHeigth default
                    rasterWidth = CInt((rasterHeigth / item.Value.Length) * item.Value.Width)
                End If

                shp.Application.Settings.SetRasterExportSize(Visio.VisRasterExportSize.visRasterFitToCustomSize, rasterWidth, rasterHeigth, Visio.VisRasterExportSizeUnits.visRasterPixel)
                shp.Export(imagepath)
                ' rotate back
                shp.Cells("angle").ResultIUForce = angle
            Catch ex As Exception
                ' Errors are only logged; whether the file exists afterwards decides if the image
                ' is kept.
                Log(ex.ToString)
            End Try
            If System.IO.File.Exists(imagepath) Then
                ' The new image reuses the physical object's guid, so it stands in for that
                ' object.
                Dim im As New Model.Image(item.Key, Nothing)
                ' use fxo guid for the image master id
                im.MasterId = item.Value.MasterId

                ' The asset holds only the file name, matching the name passed to
                ' GetAssetFileName.
                im.Files.Add(New Primitives.FileAsset(System.IO.Path.GetFileName(imagepath)))
                ' without proxy, assignLayer will crash
                If im.Proxy Is Nothing Then
                    im.Proxy = New DummyProxy("Image")
                End If
                Dim osLayerName = item.Value.Layer.Name
                ' FixLayerName may change the layer name, and the change is logged.
                Dim newLayerName = FixLayerName(osLayerName)
                If newLayerName <> osLayerName Then
                    Log(im.Guid.ToString & ": changed layername " & osLayerName & " => " & newLayerName)
                    osLayerName = newLayerName
                End If
                im.Layer = New LayerImplementation(osLayerName)
                ' Size, rotation and position are copied from the page shape.
                SyncSize(im, shp)
                SyncRotation(im, shp)
                SyncPos(im, shp)
                AddToValidLayoutObjects(im)
                ' Removal is deferred because the dictionary cannot be changed while it is being
                ' enumerated.
                toRemove.Add(item.Key)
            End If
        Next
        ' remove fxo
        For Each id In toRemove
            physicalWithoutAsset.Remove(id)
        Next
    End Sub

    ''' <summary>
    ''' Only cleans the model and writes the DWG once CheckSync has passed; on failure it calls
    ''' FailWithCode and writes nothing.
    ''' </summary>
    Private Sub WriteAutodeskHelper(vpl As Eyeshot.Model, dwg As String,
                                    layoutObjects As LayoutObjectTypes.ILayoutObjectCollection,
                                    outputdir As String)
        ' An existing file is overwritten; this only logs a warning.
        If System.IO.File.Exists(dwg) Then
            Log("Warning: overwriting existing file " & dwg)
        End If
        ' we only want to compare complex blocks for identical entities 
        Dim identical As New List(Of Tuple(Of Eyeshot.Block, Eyeshot.Block))
        ' Only blocks with the same entity count are compared, and each is compared only with the
        ' first block of its group. With blocks A, B and C where B and C match each other but not
        ' A, nothing is merged.
        Dim groups = vpl.Blocks.GroupBy(Function(bl As Eyeshot.Block) bl.Entities.Count)
        For Each group In groups
            If group.Count > 1 Then
                ' compare first element with all others
                ' remove all but first where identical pair is found
                Dim template = group.First
                For Each blk In group
                    ' The template is skipped by name, and blocks with a single entity are never
                    ' merged.
                    If Not blk.Name = template.Name AndAlso blk.Entities.Count > 1 Then
                        If BlockEntitiesAreEqual(template, blk) Then
                            ' Each pair holds the duplicate first and the block that replaces it
                            ' second.
                            identical.Add(Tuple.Create(blk, template))
                        End If
                    End If
                Next
            End If
        Next

        For Each item In identical
            If vpl.Blocks.Contains(item.Item1) Then

                ' first replace the reference blocks
                ' then remove it, there should be no references left in this case
                For Each br In (From en In vpl.Entities.OfType(Of devDept.Eyeshot.Entities.BlockReference) Where en.BlockName = item.Item1.Name)
                    ' Repoints top-level references to the kept block before the duplicate is
                    ' removed.
                    br.BlockName = item.Item2.Name
                Next
                Log("Removing block with duplicate entities: " & item.Item1.Name)
                vpl.Blocks.Remove(item.Item1)
            End If
        Next

        ' prepare dictionary for cleaner code
        Dim blocksByName As New Dictionary(Of String, devDept.Eyeshot.Block)
        ' Block names must be unique here, since Dictionary.Add throws on a repeated key.
        For Each b In vpl.Blocks
            blocksByName.Add(b.Name, b)
        Next
        ' blocks cleanup: remove blocks without reference
        Dim blocksToDelete As New List(Of Eyeshot.Block)
        ' Gets the names of blocks referenced from the model's entities, using the name lookup
        ' built above.
        Dim blocksStillInUse As HashSet(Of String) = devDept.Geometry.UtilityEx.GetReferencedBlocksNames(vpl.Entities, blocksByName)
        For Each blk In vpl.Blocks
            ' The root block is kept even though nothing references it.
            If Not blk Is vpl.RootBlock Then
                If Not blocksStillInUse.Contains(blk.Name) Then
                    blocksToDelete.Add(blk)
                End If
            End If
        Next
        ' Blocks are removed in a separate loop because the collection cannot be changed while it
        ' is being enumerated.
        For Each blk In blocksToDelete
            Log("Removing unreferenced block: " & blk.Name)
            vpl.Blocks.Remove(blk)
        Next
        ' puts entities on layer 0 in blocks, leave root block layers alone 
        For Each blk In vpl.Blocks
            If Not blk Is vpl.RootBlock Then
                For Each ent In blk.Entities
                    ' Inside blocks, every entity moves to layer "0" unless its layer name starts
                    ' with the safety prefix, compared case-insensitively; entities in the root
                    ' block keep their layers.
                    If Not ent.LayerName.ToLower.StartsWith("valvato_vistable_safety".ToLower) Then
                        ent.LayerName = "0"
                    End If
                Next
            End If
        Next

        Dim errormsg = ""
        ' total entities as array
        If Not CheckSync(vpl.Entities.ToArray, layoutObjects, errormsg) Then
            Log(errormsg)
            FailWithCode(1, outputdir, False)
            Exit Sub
        End If

        Dim autodeskPars = New devDept.Eyeshot.Translators.WriteAutodeskParams(vpl)
        ' Output is written in the AutoCAD 2004 format.
        autodeskPars.Version = devDept.Eyeshot.Translators.WriteAutodesk.versionType.AutoCAD2004
        Dim dwgWriter As devDept.Eyeshot.WorkUnit = New devDept.Eyeshot.Translators.WriteAutodesk(autodeskPars, dwg)
        ' Unlike the WRL conversion, writer exceptions are not caught here and reach the caller.
        dwgWriter.DoWork()
        ' Success is judged by the file existing after the write, and its size is logged.
        If System.IO.File.Exists(dwg) Then
            Log("dwg size bytes " & CStr(New System.IO.FileInfo(dwg).Length))
        Else
            Log("dwg not written")
            FailWithCode(1, outputdir, False)
        End If
    End Sub

End Class
