' Uses a hidden Visio instance to read a legacy drawing and copy each layout object's geometry,
' layer, color, size, rotation and font size from its matching shape into the layout model.
' InitVisio must run first, because VisioWriteBlocksAndConvertLegacyObjects throws without the
' instance. That method opens the document, records and unlocks its layers, caches cell results
' and walks the layout objects, dropping those with no shape. It then runs the ink, metadata,
' dimensioning, network and asset conversions and exports shapes as named blocks. A Finally calls
' ResetVisio to close every document so the shared instance can be reused, and ShutdownVisio quits
' it.
Imports System.Runtime.Serialization.Formatters.Binary
Imports Microsoft.Office.Interop.Visio
Imports OpenMcdf
Imports Valvato.Vistable.TypeLibrary
Imports System.Collections.Concurrent
Imports devDept.Geometry
Imports System.Xml
Imports devDept.Eyeshot
Imports devDept.Eyeshot.Entities
Imports devDept.Eyeshot.Labels
Imports Valvato.Vistable.TypeLibrary.LayoutObjectTypes
Imports System.Windows
Imports System.ComponentModel
Imports Valvato.Core
Imports System.Threading.CancellationToken
Imports Valvato.Vistable.TypeLibrary.Primitives
Imports Brushes = System.Windows.Media.Brushes

Partial Public Class Converter

    Private Sub HandlePolygon(lo As ILayoutObject, shp As Shape)
        If lo.Proxy Is Nothing Then
            lo.Proxy = New DummyProxy(lo.VistableType)
        End If

        ' The angle is stored in degrees and then zeroed, so the points converted by XYToPage
        ' below come out unrotated and the rotation lives only in Angle.
        lo.AsDimensionType().Angle = Utility.RadToDeg(shp.Cells("angle").ResultIU)
        shp.Cells("angle").ResultIUForce = 0

        ' AndAlso keeps Shapes(3) from being read unless the shape has at least three sub-shapes.
        If (shp.Shapes.Count > 2) AndAlso shp.Shapes(3).Cells("linepattern").ResultIU = 1 Then
            lo.AsPhysicalLayoutObject.MasterId = SpecialMasterGuids.PolygonWithOutline
        End If

        Dim verts As New List(Of Point3D)

        Dim v As Double() = {}
        Dim layerName As String = ""

        ' The layer name is used only to decide whether a failed path read may be tolerated.
        Try
            layerName = shp.Layer(1).Name
        Catch ex As Exception
            'ignore
        End Try

        ' Points fills v with flat local x,y pairs. A failure is swallowed only for the
        ' x_FloorSpaceFootPrint layer, which leaves v empty and yields no vertices.
        Try
            shp.PathsLocal(1).Points(1, v)
        Catch ex As Exception
            Log($"{shp.Name} {shp.UniqueID(VisUniqueIDArgs.visGetOrMakeGUID)} {ex.ToString}")
            If layerName = "x_FloorSpaceFootPrint" Then

            Else
                Throw
            End If
        End Try


        ' The loop steps over the odd indices of the pairs. For v = {0,0,2,0,2,1}, i takes 1, 3
        ' and 5, giving three points.
        For i = 1 To v.Count Step 2

            Dim xIU = v(i - 1)
            Dim yIU = v(i)

            Dim xPg, yPg As Double
            shp.XYToPage(xIU, yIU, xPg, yPg)
            Dim apt = GetPositionMillimeters(xPg, yPg)
            verts.Add(New Point3D(apt.X, apt.Y, 0))
        Next

        With CType(lo, IPolygon)
            .VerticesRelative.Clear()
            ' With fewer than three distinct points the vertex list stays empty and PosX/PosY are
            ' left unchanged.
            If verts.Distinct.Count >= 3 Then

                ' The bounding-box centre becomes the position and the vertices are stored
                ' relative to it. For (0,0), (10,0) and (10,4) the position is (5,2) and the
                ' vertices are (-5,-2), (5,-2) and (5,2).
                Dim xMin = Double.MaxValue
                Dim yMin = Double.MaxValue
                Dim xMax = Double.MinValue
                Dim yMax = Double.MinValue
                For Each pt In verts
                    xMin = System.Math.Min(xMin, pt.X)
                    xMax = System.Math.Max(xMax, pt.X)
                    yMin = System.Math.Min(yMin, pt.Y)
                    yMax = System.Math.Max(yMax, pt.Y)
                Next
                .PosX = xMin + (xMax - xMin) / 2
                .PosY = yMin + (yMax - yMin) / 2
                For Each pt In verts
                    .VerticesRelative.Add(
                        New Position(pt.X - .PosX,
                                     pt.Y - .PosY))
                Next
            End If

        End With

    End Sub
    ''' <summary>
    ''' Copies color, switches to the outline master when the line pattern is 1, copies size,
    ''' ensures a proxy and finally copies rotation.
    ''' </summary>
    Private Sub HandleArea(lo As ILayoutObject, shp As Shape)
        SyncColor(lo, shp)
        If shp.Cells("linepattern").ResultIU = 1 Then
            lo.AsPhysicalLayoutObject.MasterId = SpecialMasterGuids.AreaWithOutline
        End If

        SyncSize(lo, shp)

        If lo.Proxy Is Nothing Then
            lo.Proxy = New DummyProxy(lo.VistableType)
        End If

        SyncRotation(lo, shp)
    End Sub

    ''' <summary>
    ''' Prefers the cached FontSize from GetVisioCellResult and falls back to the live Char.Size
    ''' cell. The chain multiplies by 4838.7, so 0.1 becomes 483.87 and is returned as 484.
    ''' </summary>
    Private Function GetFontSizeMillimeters(shp As Shape) As Integer
        Dim fs As Double?


        Dim scp As ShapeProperties = GetVisioCellResult(shp.ID)
        If scp IsNot Nothing Then
            fs = scp.FontSize
        End If
        If Not fs.HasValue Then
            fs = shp.Cells("Char.Size").ResultIU
        End If
        Dim size As Double?
        size = fs * 25.4 'mm
        size = size * 100 'Im[Skalenfaktor]
        size = size * 2.54 'pt
        size = size * 0.75 'px

        Return size
    End Function

    Public ReadOnly Property IsVisioAlive As Boolean
        Get
            ' True once InitVisio has created the instance.
            Return _vApp IsNot Nothing
        End Get
    End Property
    Public Sub InitVisio()
        Dim sw As New Stopwatch
        sw.Start()
        ' Setting AlertResponse to Ok makes Visio answer its dialogs itself instead of blocking
        ' the hidden instance.
        _vApp = New InvisibleApp
        _vApp.AlertResponse = MsgBoxResult.Ok

        Log("Visio: " & _vApp.Version)
        _vApp.UndoEnabled = False
        _vApp.ShowChanges = False

        sw.Stop()
        Log("Init visio environment ms=" & sw.ElapsedMilliseconds)
    End Sub

    ReadOnly Property vApp As InvisibleApp
        Get
            Return _vApp
        End Get
    End Property

    Private Function VisioWriteBlocksAndConvertLegacyObjects(metaDataVersion As System.Version,
                                         outputdir As String,
                                         vsd As String,
                                         toExtractViaVisio As List(Of Guid),
                                         dwg As String,
                                         inkList As List(Of List(Of Position)),
                                         ByRef nodes As List(Of INode),
                                         ByRef edges As List(Of IEdge),
                                         dimensionings As Dictionary(Of Guid, devDept.Eyeshot.Entities.LinearDim),
                                         visioLayers As List(Of ILayer),
                                         layoutObjects As Valvato.Vistable.TypeLibrary.LayoutObjectTypes.ILayoutObjectCollection,
                                         ignoreVersion As Boolean,
                                         restoreDxfFromShape As Dictionary(Of Guid, IDxfObject),
                                         physicalWithoutAsset As Dictionary(Of Guid, IPhysicalLayoutObject),
                                         fontSizes As Dictionary(Of Guid, Double)
                                         ) As List(Of String)

        If vApp Is Nothing Then Throw New InvalidOperationException("visio environment required")
        ' These per-document caches are cleared so results from a previous drawing do not carry
        ' over.
        _dictResults.Clear()
        _dictShapes.Clear()
        ' The Try/Finally makes ResetVisio close the opened document even when conversion throws.
        Try
        vApp.Documents.OpenEx(vsd, VisOpenSaveArgs.visOpenDontList Or VisOpenSaveArgs.visOpenMacrosDisabled)

        ' Only the active page is read.
        Dim pg = vApp.ActivePage
        Dim ls = pg.Layers
        For l = 1 To ls.Count
            Dim oLayer = ls(l)
            ' Layer names are fixed in the document itself, so later shp.Layer lookups see the
            ' fixed names.
            Dim lnameFixed = FixLayerName(oLayer.Name)
            If lnameFixed <> oLayer.Name Then
                Log($"Fixing layer name: {oLayer.Name} => ")
                oLayer.Name = lnameFixed
                Log($"{oLayer.Name}")
            End If

            ' Visibility and lock are recorded before the lock is cleared, so the reported state
            ' is the original one.
            visioLayers.Add(New LayerImplementation With {.Name = oLayer.Name,
                                                          .IsVisible = oLayer.CellsC(VisCellIndices.visLayerVisible).ResultIU = 1,
                                                          .IsLocked = oLayer.CellsC(VisCellIndices.visLayerLock).ResultIU = 1
                                                          })

            If oLayer.CellsC(VisCellIndices.visLayerLock).ResultIU = 1 Then
                oLayer.CellsC(VisCellIndices.visLayerLock).ResultIUForce = 0
            End If

            ReportProgress(l / ls.Count * 100)
        Next
        ' A caching failure is only logged, and GetFontSizeMillimeters then falls back to the live
        ' cell.
        Try
            StoreVisioCellResults(pg)
        Catch ex As Exception
            Log(ex.ToString())
        End Try

        'enforce compatibility with v8 clickfinity layouts
        EnforceLayoutCompat(metaDataVersion, pg, layoutObjects, outputdir)

        ' Objects without a shape are collected here and removed after the loop, because removing
        ' them inside the For Each would break the enumeration.
        Dim LoWithoutShape As New List(Of ILayoutObject)

        Log($"stored layoutObjects = {layoutObjects.Count}")
        Log($"shapes on page = {pg.Shapes.Count}")

        ConvertDxfObjects(layoutObjects, pg, outputdir)

        Dim count = layoutObjects.Count
        Dim counter As Integer
        For Each lo As ILayoutObject In layoutObjects

            counter += 1
            Select Case lo.VistableType
                ' These types get no shape lookup, layer or position here and never enter
                ' LoWithoutShape, so they always survive the removal below.
                Case "PermanentMeasure", "Kamera", "KNOTEN", "KANTE", "Dxf", "DXF", "Sign" : Continue For
            End Select
            Dim shp = ShapeFromLo(lo, pg, lo.VistableType <> "Unbekannt")
            If shp Is Nothing Then
                LoWithoutShape.Add(lo)
            Else
                ' A text field only records its font size. Dictionary.Add throws if a Guid
                ' repeats.
                If lo.VistableType = "TextField" Then
                    fontSizes.Add(lo.Guid, GetFontSizeMillimeters(shp))
                Else

                    If lo.VistableType = "Polygon" Then
                        HandlePolygon(lo, shp)
                    End If
                    If lo.VistableType = "Flaeche" Then
                        HandleArea(lo, shp)
                    End If

                    If lo.Proxy Is Nothing Then
                        lo.Proxy = New DummyProxy(lo.VistableType)
                    End If

                    ' The first layer is taken; a shape without a layer throws and the object goes
                    ' to the lostAndFound layer.
                    Try
                        Dim layerName = shp.Layer(1).Name
                        Dim fixedName = FixLayerName(layerName)
                        If fixedName <> layerName Then
                            Log($"{lo.Guid.ToString}: changed layername {layerName} => {fixedName}")
                            layerName = fixedName
                        End If
                        lo.Layer = New LayerImplementation(layerName)
                    Catch ex As Exception
                        lo.Layer = New LayerImplementation("vtlConverter.lostAndFound")
                    End Try


                    ' Images get a layer and a proxy but no position, progress report or font
                    ' size.
                    If lo.VistableType = "Image" Then

                    Else


                        ReportProgress(counter / count * 100)

                        ' Objects of these foreign types move from toExtractViaVisio to
                        ' physicalWithoutAsset, so they are exported by the later call after
                        ' ValidateFileAssets rather than the first one.
                        Select Case shp.ForeignType
                            Case CShort(-32256), &H10, &H20

                                If toExtractViaVisio.Contains(lo.Guid) Then
                                    toExtractViaVisio.Remove(lo.Guid)
                                    If Not physicalWithoutAsset.ContainsKey(lo.Guid) Then
                                        physicalWithoutAsset.Add(lo.Guid, lo)
                                    End If

                                End If
                        End Select
                        ' Polygons already got their position from the vertex bounding box, and
                        ' SyncPos would overwrite it.
                        If lo.VistableType <> "Polygon" Then SyncPos(lo, shp)

                        If TypeOf lo Is IPhysicalLayoutObject Then
                            lo.AsPhysicalLayoutObject.FontSize = GetFontSizeMillimeters(shp)
                        End If
                    End If
                End If

            End If
        Next
        ReportProgress(0)

        Log($"invalid layout objects without shape: {LoWithoutShape.Count}")
        For Each objectWithoutShape In LoWithoutShape
            layoutObjects.Remove(objectWithoutShape)
        Next
        ' ConvertInk runs before ConvertToNewMetaData, which receives the same inkList.
        ConvertInk(pg, inkList)
        ConvertToNewMetaData(outputdir, pg, inkList, ignoreVersion)
        ConvertToNewViewData(outputdir)

        ' Dimensionings see only the physical objects that remain after the removal above.
        ConvertDimensionings(pg, layoutObjects.OfType(Of IPhysicalLayoutObject).ToList, dimensionings)

        Dim vectorShapeBlocks As New List(Of String)

        vectorShapeBlocks.AddRange(ExportShapesToNamedBlocks(toExtractViaVisio, pg))

        ReportProgress(0)

        ConvertNetworks(pg, layoutObjects, nodes, edges)

        ValidateFileAssets(pg, outputdir, layoutObjects.Where(Function(lo) lo.VistableType = "Image" OrElse lo.VistableType = "Dxf"), restoreDxfFromShape, physicalWithoutAsset)

        ' These exports follow ValidateFileAssets, which receives both dictionaries, so the keys
        ' are read after validation.
        vectorShapeBlocks.AddRange(ExportShapesToNamedBlocks(physicalWithoutAsset.Keys.ToList, pg))
        vectorShapeBlocks.AddRange(ExportShapesToNamedBlocks(restoreDxfFromShape.Keys.ToList, pg))


        Return vectorShapeBlocks
        Finally
            ResetVisio()
        End Try
    End Function

    Private Sub ResetVisio()
        If _vApp IsNot Nothing Then
            ' Answering No to alerts lets documents close without saving, which discards the angle
            ' resets and layer unlocks made during conversion.
            _vApp.AlertResponse = MsgBoxResult.No
            ' Documents are closed from the last index down so removals do not shift the ones
            ' still to be closed; each failure is logged and the loop continues.
            For i = _vApp.Documents.Count To 1 Step -1
                Try
                    _vApp.Documents(i).Close()
                Catch ex As Exception
                    Log(ex.ToString())
                End Try
            Next
        End If
    End Sub
    Public Sub ShutdownVisio()
        If _vApp IsNot Nothing Then
            Try
                ' Errors raised while quitting are logged rather than propagated.
                _vApp.AlertResponse = MsgBoxResult.No
                _vApp.Quit()
            Catch ex As Exception
                Log(ex.ToString())
            End Try
        End If
    End Sub

End Class
