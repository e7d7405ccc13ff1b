' Adapts layouts converted from older versions so they match what current versions expect, working
' on a Visio page and its collection of layout objects. EnforceLayoutCompat first derives an
' effective version. Below set version thresholds, it binds objects to their shapes through
' ShapeFromLo and pulls legacy data through a temporary proxy. It also replaces or drops objects,
' deletes obsolete page shapes and remaps area type names. ShapeFromLo caches resolved shapes in
' _dictShapes, and StoreVisioCellResults fills _dictResults with batch-read cell values per shape
' ID. CreateMaster copies an image or DXF object's asset files into a per-master folder under the
' temporary directory and writes a master.xml describing them.
Imports System.Runtime.InteropServices
Imports System.IO
Imports System.Reflection
Imports System.Xml
Imports Visio = Microsoft.Office.Interop.Visio
Imports OpenMcdf
Imports Valvato.Vistable.TypeLibrary
Imports System.Xml.Serialization

Imports Valvato.Vistable.TypeLibrary.LayoutObjectTypes
Imports Valvato.Vistable.TypeLibrary.Models
Imports Valvato.Vistable.TypeLibrary.Primitives
Imports Valvato.Vistable.Model


Partial Public Class Converter


    ''' <summary>
    ''' Reads several cell values of every shape on the page with one Page.GetResults call per value
    ''' and stores one ShapeProperties per shape ID in _dictResults, so the values can later be read
    ''' from memory instead of querying cells shape by shape.
    ''' </summary>
    Public Sub StoreVisioCellResults(page As Visio.Page)
        Dim selectedShapes As Visio.Selection = CType(page, Visio.IVPage).CreateSelection(Visio.VisSelectionTypes.visSelTypeAll, Visio.VisSelectMode.visSelModeSkipSuper)

        ' Starts as an empty array; GetIDs fills it with the IDs of the selected shapes.
        Dim shapeIDs(-1) As Integer
        Dim count = 0

        'resolve all ids of selected shapes and convert to a list of ints
        selectedShapes.GetIDs(shapeIDs)
        Dim ids = shapeIDs.ToList()

        ' IDs of 0 and IDs above Short.MaxValue are dropped because the request stream holds Short
        ' values, so CShort would overflow on an ID such as 40000.
        ids.RemoveAll(Function(id) id = 0)
        ids.RemoveAll(Function(id) id > Short.MaxValue)
        shapeIDs = ids.ToArray()

        ' Each request entry takes four Shorts (sheet ID, section, row, cell), the stream layout
        ' Page.GetResults expects, so each array holds four entries per shape; with 3 shapes it
        ' has 12 elements, indexes 0 to 11.
        Dim srcPinX() As Short = New Short(shapeIDs.Count * 4 - 1) {}
        Dim srcPinY() As Short = New Short(shapeIDs.Count * 4 - 1) {}
        Dim srcCharSize() As Short = New Short(shapeIDs.Count * 4 - 1) {}
        Dim srcWidth() As Short = New Short(shapeIDs.Count * 4 - 1) {}
        Dim srcHeight() As Short = New Short(shapeIDs.Count * 4 - 1) {}
        Dim srcAngle() As Short = New Short(shapeIDs.Count * 4 - 1) {}

        ' cellIndex advances by 4 per shape, so shape k's entry starts at 4*k in every request
        ' array.
        Dim cellIndex As Integer = 0
        Dim unitCodes(shapeIDs.Count - 1) As Object

        'crate params
        For Each id In shapeIDs
            srcPinX(cellIndex) = CShort(id)
            srcPinX(cellIndex + 1) = 1
            srcPinX(cellIndex + 2) = 1
            srcPinX(cellIndex + 3) = 0

            srcPinY(cellIndex) = CShort(id)
            srcPinY(cellIndex + 1) = 1
            srcPinY(cellIndex + 2) = 1
            srcPinY(cellIndex + 3) = 1

            srcCharSize(cellIndex) = CShort(id)
            srcCharSize(cellIndex + 1) = 3
            srcCharSize(cellIndex + 2) = 0
            srcCharSize(cellIndex + 3) = 7

            srcWidth(cellIndex) = CShort(id)
            srcWidth(cellIndex + 1) = 1
            srcWidth(cellIndex + 2) = 1
            srcWidth(cellIndex + 3) = 2

            srcHeight(cellIndex) = CShort(id)
            srcHeight(cellIndex + 1) = 1
            srcHeight(cellIndex + 2) = 1
            srcHeight(cellIndex + 3) = 3

            srcAngle(cellIndex) = CShort(id)
            srcAngle(cellIndex + 1) = 1
            srcAngle(cellIndex + 2) = 1
            srcAngle(cellIndex + 3) = 6

            cellIndex += 4
        Next

        For Each unitCode In unitCodes
            unitCode = Visio.VisUnitCodes.visMillimeters
        Next

        ' These start empty; GetResults replaces them with one result per request entry, in
        ' request order.
        Dim resultsPinX As Object() = New Object() {}
        Dim resultsPinY As Object() = New Object() {}
        Dim resultsCharSize As Object() = New Object() {}
        Dim resultsWidth As Object() = New Object() {}
        Dim resultsHeight As Object() = New Object() {}
        Dim resultsAngle As Object() = New Object() {}

        ' With no shapes left the arrays are empty and GetResults is skipped; the loop below then
        ' has nothing to read.
        If srcPinX.Length > 0 Then
            page.GetResults(srcPinX, 0, unitCodes, resultsPinX)
            page.GetResults(srcPinY, 0, unitCodes, resultsPinY)
            page.GetResults(srcCharSize, 0, unitCodes, resultsCharSize)
            page.GetResults(srcWidth, 0, unitCodes, resultsWidth)
            page.GetResults(srcHeight, 0, unitCodes, resultsHeight)
            page.GetResults(srcAngle, 0, unitCodes, resultsAngle)
        End If

        ' The k-th shape's results sit at index k-1 in each result array because every request
        ' array lists the shapes in the same order.
        For Each id In shapeIDs
            count += 1
            Dim pinX = resultsPinX(count - 1)
            Dim pinY = resultsPinY(count - 1)
            Dim charSize = resultsCharSize(count - 1)
            Dim width = resultsWidth(count - 1)
            Dim height = resultsHeight(count - 1)
            Dim angle = resultsAngle(count - 1)

            Dim s = New ShapeProperties(CShort(id), pinX, pinY, charSize, width, height, angle)
            _dictResults.Add(id, s)
        Next
    End Sub

    ''' <summary>
    ''' Finds the Visio shape for a layout object. It tries the _dictShapes cache keyed by the
    ''' object's Guid, then the UniqueID, then, when useFailbacks is set, the UniqueID within a
    ''' group and the object's name. Returns Nothing when no lookup succeeds.
    ''' </summary>
    Public Function ShapeFromLo(lo As LayoutObjectTypes.ILayoutObject, page As Visio.Page, Optional useFailbacks As Boolean = True) As Visio.Shape
        Dim resultShape As Visio.Shape
        resultShape = Nothing

        If _dictShapes.ContainsKey(lo.Guid) Then
            resultShape = _dictShapes(lo.Guid).Item2
            ' A cached shape whose ID is 0 is treated as unresolvable and yields Nothing.
            If resultShape.ID = 0 Then
                Return Nothing
            End If
        Else
            Try
                ' Shapes.Item accepts a UniqueID string, so the Guid is formatted upper case
                ' inside braces; a missing shape raises an exception, which is caught and leaves
                ' resultShape Nothing.
                resultShape = page.Shapes($"{{{lo.Guid.ToString.ToUpper}}}")
            Catch ex As Exception
                'not found via UniqueID
            End Try


            If useFailbacks Then
                'try failback within group
                If resultShape Is Nothing Then
                    Try
                        resultShape = page.Shapes($"*{{{lo.Guid.ToString.ToUpper}}}")
                        If resultShape IsNot Nothing Then
                            Log($"shp resolved within group: {lo.Guid.ToString}")
                        End If
                    Catch ex As Exception
                        'not present / failed
                    End Try
                End If

                'try failback via name
                If resultShape Is Nothing Then
                    Try
                        ' Any exception here, from the name conversion or the lookup, just leaves
                        ' resultShape Nothing.
                        Dim name As String = lo.AsNamedType().Name
                        resultShape = page.Shapes(name)
                        If resultShape IsNot Nothing Then
                            Log($"shp resolved via name failback: {lo.Guid.ToString}")
                        End If
                    Catch ex As Exception
                        'not present / failed
                    End Try
                End If

            End If

            ' Only found shapes are cached, so a miss repeats every lookup on the next call.
            ' visGetOrMakeGUID gives the shape a UniqueID if it has none, and that Guid is stored
            ' alongside the shape.
            If resultShape IsNot Nothing Then
                _dictShapes.Add(lo.Guid, Tuple.Create(Guid.Parse(resultShape.UniqueID(Visio.VisUniqueIDArgs.visGetOrMakeGUID)), resultShape))
            End If
        End If
        Return resultShape
    End Function


    ''' <summary>
    ''' Concatenates major, minor and the build padded to three digits into one integer for
    ''' threshold comparisons: 2.6.0 gives 26000, 2.7.3 gives 27003 and 0.0.0 gives 0. A two-digit
    ''' minor lengthens the number, e.g. 2.10.0 gives 210000.
    ''' </summary>
    Private Function VersionNormalized(version As System.Version) As Integer
        Return Val($"{version.Major}{version.Minor}{version.Build.ToString("D3")}")
    End Function

    ''' <summary>
    ''' change the converted layout to match the target version
    ''' </summary>
    Private Sub EnforceLayoutCompat(metaDataVersion As System.Version, page As Visio.Page, ByRef layoutObjects As ILayoutObjectCollection, tmpDir As String)

        ' Stays 0.0.0 when the page sheet has no User.Version cell.
        Dim pageSheetVersion As New System.Version(0, 0, 0)
        If page.PageSheet.CellExists("User.Version", Visio.VisExistsFlags.visExistsAnywhere) Then
            Dim user_Version As String = page.PageSheet.Cells("User.Version").ResultStrU(0)

            ' The cell value needs at least three dot-separated numeric parts, e.g. "2.6.0"
            ' becomes Version(2, 6, 0); fewer parts or non-numeric text makes the index access or
            ' CInt throw.
            Dim parts As String() = user_Version.Split(New Char() {"."c})
            Log($"Vtl version page sheet: {user_Version}")
            pageSheetVersion = New System.Version(CInt(parts(0)), CInt(parts(1)), CInt(parts(2)))
        Else
            Log($"Vtl version page sheet is not available.")
        End If

        Dim effectiveVersion As System.Version
        ' The metadata version wins whenever its major part is above 0. Otherwise the page sheet
        ' version is used, and a missing one (0.0.0) normalizes to 0, so every legacy branch below
        ' applies.
        If metaDataVersion.Major > 0 Then
            effectiveVersion = metaDataVersion
        Else
            effectiveVersion = pageSheetVersion
        End If

        Log($"effective version: {effectiveVersion.ToString}")

        Dim normalizedVersion = VersionNormalized(effectiveVersion)

        'obsolete lo that were removed while enforcing compat
        Dim obsoleteLos = New List(Of ILayoutObject)
        Dim newLos = New List(Of ILayoutObject)

        Dim count = 0
        For Each lo In layoutObjects
            count += 1

            'lo type agnostic modifiers
            Select Case True
                ' Camera objects are always dropped, whatever the version.
                Case TypeOf lo Is LayoutCamera
                    obsoleteLos.Add(lo)

                Case TypeOf lo Is IImage
                    ' Up to 2.6.0 the image is bound to its shape through a temporary proxy, its
                    ' current and legacy data are read from the shape, its assets are relocated
                    ' into tmpDir and the proxy is detached. If no shape is found the object is
                    ' left as is.
                    If normalizedVersion <= 26000 Then
                        Dim shp = ShapeFromLo(lo, page)
                        If shp IsNot Nothing Then
                            lo.Proxy = New Experimental.VisioEngineProxy(shp)
                            lo.UseProxy = True

                            CType(lo, Image).RetrieveDataFromProxy()
                            CType(lo, Image).RetrieveLegacyDataFromProxy()
                            RelocateImageAssets(lo, page, tmpDir)
                            lo.Proxy = Nothing
                        End If
                    End If

                Case TypeOf lo Is IDxfObject
                    ' Same sequence as for images, with DXF assets relocated instead.
                    If normalizedVersion <= 26000 Then

                        Dim shp = ShapeFromLo(lo, page)
                        If shp IsNot Nothing Then
                            lo.Proxy = New Experimental.VisioEngineProxy(shp)
                            lo.UseProxy = True

                            CType(lo, Valvato.Vistable.Model.DxfObject).RetrieveDataFromProxy()
                            CType(lo, Valvato.Vistable.Model.DxfObject).RetrieveLegacyDataFromProxy()

                            RelocateDxfAssets(lo, page, tmpDir)
                            lo.Proxy = Nothing
                        End If
                    End If

                Case TypeOf lo Is ITextField
                    ' Text fields use a higher threshold: everything up to 2.7.3 (27003) reads
                    ' legacy data from the shape, and no assets are relocated.
                    If normalizedVersion <= 27003 Then
                        Dim shp = ShapeFromLo(lo, page)
                        If shp IsNot Nothing Then
                            lo.Proxy = New Experimental.VisioEngineProxy(shp)
                            lo.UseProxy = True

                            CType(lo, TextField).RetrieveDataFromProxy()
                            CType(lo, TextField).RetrieveLegacyDataFromProxy()
                            lo.Proxy = Nothing
                        End If
                    End If

                Case TypeOf lo Is IPhysicalLayoutObject
                    ' An object typed "Polygon" that is not an IPolygon is always marked for
                    ' removal. When its shape is found, its data is read through the proxy and
                    ' copied into a new Polygon with the same Guid, which replaces it. Without a
                    ' shape it is removed with no replacement.
                    If lo.VistableType = "Polygon" Then

                        If TypeOf lo IsNot IPolygon Then
                            obsoleteLos.Add(lo)
                            Dim shp = ShapeFromLo(lo, page)
                            If shp IsNot Nothing Then
                                lo.Proxy = New Experimental.VisioEngineProxy(shp)
                                lo.UseProxy = True

                                lo.RetrieveDataFromProxy()
                                CType(lo, PhysicalLayoutObject).RetrieveLegacyDataFromProxy()
                                lo.Proxy = Nothing

                                Dim warehouseGrid As New Polygon(lo.Guid, Nothing)
                                warehouseGrid.Proxy = New DummyProxy(warehouseGrid.VistableType)
                                Utils.CopyProperties(lo, warehouseGrid, False, False, False)
                                newLos.Add(warehouseGrid)
                            End If
                        End If
                    Else
                        If normalizedVersion <= 26000 Then

                            ' Only physical objects of type "Unbekannt" are refreshed here; after
                            ' their data is read, the proxy is switched off and the object's size
                            ' and rotation are synchronized with the shape.
                            If lo.VistableType = "Unbekannt" Then

                                Dim shp = ShapeFromLo(lo, page)

                                If shp IsNot Nothing Then
                                    lo.Proxy = New Experimental.VisioEngineProxy(shp)
                                    lo.UseProxy = True

                                    lo.RetrieveDataFromProxy()
                                    CType(lo, PhysicalLayoutObject).RetrieveLegacyDataFromProxy()
                                    lo.Proxy = Nothing
                                    lo.UseProxy = False

                                    SyncSize(lo, shp)
                                    SyncRotation(lo, shp)
                                End If
                            End If
                        End If
                    End If
            End Select
            ' Progress is the share of objects processed, e.g. object 5 of 20 reports 25.
            ReportProgress(CInt((count / layoutObjects.Count) * 100))
        Next

        'remove obsolete loz
        For Each value In obsoleteLos
            ' Obsolete objects are removed first, and the replacements that reuse their Guids are
            ' added afterwards.
            Log($"Removing invalid layoutObject: {value.Guid.ToString}{vbTab}{value.VistableType}")
            layoutObjects.Remove(value)
        Next

        For Each value In newLos
            layoutObjects.Add(value)
            Log($"Adding new layoutObject: {value.Guid.ToString}{vbTab}{value.VistableType}")
        Next

        ' Below 2.3.0, page shapes are inspected by their Data2 value and collected for deletion;
        ' the deletion happens only after the enumeration of page.Shapes has finished.
        If normalizedVersion < 23000 Then

            'remove legacy pagesheet templates for compatibility with recent vistable editor versions
            Dim shapesToDelete As New List(Of Visio.Shape)
            Dim shapeIndex = 0
            Dim shapeCount = page.Shapes.Count
            For Each shp As Visio.Shape In page.Shapes
                shapeIndex += 1
                Select Case shp.Data2
                    Case "Flaeche"
                        ' Cell values from GetVisioCellResult are used when it returns any;
                        ' otherwise the four cells are read from the shape in internal units.
                        Dim cells = GetVisioCellResult(shp.ID)
                        Dim pinX As Double?
                        Dim pinY As Double?
                        Dim width As Double?
                        Dim height As Double?

                        If cells IsNot Nothing Then
                            pinX = cells.PinX
                            pinY = cells.PinY
                            width = cells.Width
                            height = cells.Height
                        Else
                            pinX = shp.Cells("pinx").ResultIU
                            pinY = shp.Cells("piny").ResultIU
                            width = shp.Cells("width").ResultIU
                            height = shp.Cells("height").ResultIU
                        End If


                        ' A "Flaeche" shape is deleted as soon as pin X, pin Y, width or height is
                        ' infinite or NaN; Continue For skips the remaining checks for that shape.
                        If Double.IsInfinity(pinX) OrElse Double.IsNaN(pinX) Then
                            shapesToDelete.Add(shp)
                            Continue For
                        End If

                        If Double.IsInfinity(pinY) OrElse Double.IsNaN(pinY) Then
                            shapesToDelete.Add(shp)
                            Continue For
                        End If

                        If Double.IsInfinity(width) OrElse Double.IsNaN(width) Then
                            shapesToDelete.Add(shp)
                            Continue For
                        End If

                        If Double.IsInfinity(height) OrElse Double.IsNaN(height) Then
                            shapesToDelete.Add(shp)
                            Continue For
                        End If
                    Case "EdgeIndicator"
                        ' EdgeIndicator shapes are always deleted in this version range.
                        shapesToDelete.Add(shp)
                    Case "Polygon"
                        ' Polygons whose User.Att formula holds the AreaType attribute with value
                        ' Free are deleted. Each """" in the VB literal yields two quote
                        ' characters, matching the doubled quotes that a Visio string formula uses
                        ' for embedded quotes.
                        If normalizedVersion < 23006 Then
                            If shp.CellExists("User.Att", Visio.VisExistsFlags.visExistsAnywhere) Then
                                Dim attributeCell = shp.Cells("User.Att")

                                If attributeCell.Formula.Contains("<Attribute Name=""""Valvato.Vistable.FloorSpaceFootprint.AreaType""""" & " Unit=""""""""><Value>Free</Value>") Then
                                    shapesToDelete.Add(shp)
                                End If
                            End If
                        End If

                End Select
                ' Reports the share of page shapes inspected, e.g. shape 30 of 120 gives 25.
                ReportProgress(CInt((shapeIndex / shapeCount) * 100))
            Next

            For Each shape In shapesToDelete
                Log($"Deleting obsolete shape: {shape.Name}")
                ' Deletion runs after the enumeration so that page.Shapes is not changed while it
                ' is being walked.
                shape.Delete()
            Next
        End If

        'modifiers based on type (template type etc.)
        If normalizedVersion <= 26000 Then
            ' Up to 2.6.0, area types of resource objects are mapped from English or variant
            ' spellings to German names. The comparison ignores case and surrounding spaces, e.g.
            ' " Storage " becomes "Lager". Unlisted values stay unchanged, and each log line
            ' records the old value before it is replaced.
            For Each item In layoutObjects.OfType(Of IResourceType)()

                Select Case item.AreaType.ToLowerInvariant().Trim()
                    'invalid entries from allplan 5
                    Case "open space", "openspace", "free"
                        Log($"invalid area type fixed: {item.AreaType}")
                        item.AreaType = "Freifläche"
                    Case "unspecified"
                        Log($"invalid area type fixed: {item.AreaType}")
                        item.AreaType = "Unbestimmt"
                    Case "ignore", "ignorieren"
                        Log($"invalid area type fixed: {item.AreaType}")
                        item.AreaType = "N/A"
                    Case "production"
                        Log($"invalid area type fixed: {item.AreaType}")
                        item.AreaType = "Fertigung"
                    Case "assembly"
                        Log($"invalid area type fixed: {item.AreaType}")
                        item.AreaType = "Montage"
                    Case "storage"
                        Log($"invalid area type fixed: {item.AreaType}")
                        item.AreaType = "Lager"
                    Case "transportation"
                        Log($"invalid area type fixed: {item.AreaType}")
                        item.AreaType = "Transport"
                    Case "administration"
                        Log($"invalid area type fixed: {item.AreaType}")
                        item.AreaType = "Verwaltung"
                    Case "auxiliary"
                        Log($"invalid area type fixed: {item.AreaType}")
                        item.AreaType = "Nebenfläche"
                End Select
            Next
        End If
    End Sub

    ''' <summary>
    ''' Removes the space from two network names, e.g. "Externe Logistik" becomes "ExterneLogistik";
    ''' any other name is returned unchanged.
    ''' </summary>
    Private Function RenameNetwork(networkName As String) As String
        Select Case networkName
            Case "Manueller Transport"
                Return "ManuellerTransport"
            Case "Externe Logistik"
                Return "ExterneLogistik"
            Case Else
                Return networkName
        End Select
    End Function

    ''' <summary>
    ''' Declared as the default property, so Me(tempDir) in this class resolves to this path:
    ''' MasterSubDirName joined under the given temporary directory.
    ''' </summary>
    Default Public ReadOnly Property MasterSubDirFullName(tmpDir As String) As String
        Get
            Return Path.Combine(tmpDir, MasterSubDirName)
        End Get
    End Property

    ''' <summary>
    ''' migitage artifacts from introduction of masters (prior to first official release)
    ''' artifacts on import side are dealt with in vtl importer
    ''' artifacts are addressed in alpha to legacy converter as well.
    ''' </summary>
    ''' <exception cref="ArgumentException"></exception>
    Public Sub CreateMaster(lo As LayoutObjectTypes.ILayoutObject, assets As List(Of String), tempDir As String)
        ' The check compares exact runtime types, so subclasses of DxfObject or Image are rejected
        ' as well.
        If lo.GetType IsNot GetType(Valvato.Vistable.Model.DxfObject) AndAlso lo.GetType IsNot GetType(Image) Then Throw New ArgumentException("image or dxf required")

        'workaround
        Try
            ' Creates a folder named by the object's Guid under the master directory; any failure
            ' here is ignored.
            Dim path = Me(tempDir)
            Directory.CreateDirectory(IO.Path.Combine(path, lo.Guid.ToString))
        Catch ex As Exception
        End Try

        Dim masterId As Guid = Guid.Empty


        Select Case lo.GetType
            Case GetType(Valvato.Vistable.Model.DxfObject)
                Dim dxf = CType(lo, Valvato.Vistable.Model.DxfObject)

                ' A missing master id is generated and written back to the object, so later calls
                ' for the same object reuse the same master folder.
                If dxf.MasterId.Equals(Guid.Empty) Then
                    dxf.MasterId = Guid.NewGuid
                End If

                masterId = dxf.MasterId
            Case GetType(Image)
                Dim img = CType(lo, Image)

                If img.MasterId.Equals(Guid.Empty) Then
                    img.MasterId = Guid.NewGuid
                End If

                masterId = img.MasterId
        End Select

        Dim master = New Master(masterId, lo.VistableType)


        For Each asset In assets
            ' Each asset lands in the master folder under its own file name; an existing file is
            ' kept and not overwritten, so assets with the same file name share one copy.
            Dim dest = IO.Path.Combine(Me(tempDir), masterId.ToString, IO.Path.GetFileName(asset))

            Directory.CreateDirectory(IO.Path.GetDirectoryName(dest))
            If Not File.Exists(dest) Then
                Try
                    File.Copy(asset, dest)
                Catch ex As Exception
                    'vistable 24 and earlier possibly created multiple lo with the same levelManager resource asset
                    'master might be missing, exception maybe captured in layoutviewmodelbase.applymaster
                End Try
            End If

            'note: file for masterisation does not necessarily exist,
            'see note above
            If File.Exists(dest) Then
                ' An asset is registered on both the object and the master only when the
                ' destination file exists after the copy attempt; a failed copy leaves it
                ' unregistered.
                Dim fileA = New FileAsset(Path.GetFileName(asset))
                CType(lo, IFileAssetType).Files.Add(fileA)
                master.Files.Add(fileA)
            End If
        Next

        ' The master description is written as master.xml beside the copied assets, even when no
        ' asset was registered.
        master.Serialize(Path.Combine(Me(tempDir), masterId.ToString, "master.xml"))
    End Sub


End Class
