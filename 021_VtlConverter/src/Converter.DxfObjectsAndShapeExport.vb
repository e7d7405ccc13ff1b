' Recovers DXF layout objects from the Visio groups that represent them, and exports Visio shapes
' to DWG files whose blocks are named after item GUIDs. ConvertDxfObjects finds each group's front
' and rear child shapes and matches them to layout objects by cluster id and master id. It copies
' position and rotation from the rear shape, and size from the rear or front shape, through the
' Sync helpers, which prefer cached cell results over live cells. It then merges layers, original
' sizes and files into one surviving object and rebuilds the collection. ExportShapesToNamedBlocks
' first tries to read embedded foreign data with Eyeshot, then sends the remaining shapes in
' batches through a temporary Visio document and the DWG export add-on.
Imports Microsoft.Office.Interop
Imports Microsoft.VisualBasic.Logging
Imports Valvato.Vistable.BasicObjectProperties
Imports Valvato.Vistable.Model.Primitives
Imports Valvato.Vistable.TypeLibrary
Imports Valvato.Vistable.TypeLibrary.Common
Imports Valvato.Vistable.TypeLibrary.Interfaces
Imports Valvato.Vistable.TypeLibrary.LayoutObjectTypes
Imports Valvato.Vistable.TypeLibrary.Primitives
Imports Prism
Imports devDept.Eyeshot
Imports devDept.Eyeshot.Entities
Imports devDept.Eyeshot.Translators
Imports devDept.Geometry
Imports System.Drawing
Imports System.IO
Imports System.Text.RegularExpressions
Imports devDept.Serialization
Imports Valvato.Vistable.Model
Imports OpenMcdf
Imports devDept.Eyeshot.CustomEntities
Imports devDept.Eyeshot.Translators.Dxf

Partial Public Class Converter


#Region "vtl data replacement"

    ''' <summary>
    ''' Picks the dimension's X axis for the measurement type; any other type gets a zero vector.
    ''' </summary>
    Private Function GetAxisX(extLine1 As Point3D, extLine2 As Point3D, nature As MeasurementType) As Vector3D
        Select Case nature
            Case MeasurementType.Aligned

                ' Orders the points so an aligned axis points towards larger coordinates. Example:
                ' extLine1 (10,5) and extLine2 (2,8) are swapped because 2 < 10, giving the axis
                ' (8,-3,0).
                If extLine2.X < extLine1.X OrElse extLine2.Y < extLine1.Y Then
                    Utility.Swap(extLine1, extLine2)
                End If

                Return New Vector3D(extLine1, extLine2)
            Case MeasurementType.Horizontal
                Return Vector3D.AxisX
            Case MeasurementType.Vertical
                Return Vector3D.AxisY
            Case Else
                Return New Vector3D(0, 0, 0)
        End Select
    End Function

    ''' <summary>
    ''' Builds an Eyeshot linear dimension on a plane whose origin is extLine1 flattened to z = 0.
    ''' </summary>
    Private Function GetLinearDim(extLine1 As Point3D, extLine2 As Point3D, dimLinePos As Point3D, nature As MeasurementType, textHeight As Double) As LinearDim
        Dim axisX = GetAxisX(extLine1, extLine2, nature)
        ' Z cross X turns the axis 90° counter-clockwise in the XY plane, e.g. (8,-3,0) becomes
        ' (3,8,0), so the plane stays right-handed.
        Dim axisY = Vector3D.Cross(Vector3D.AxisZ, axisX)

        Dim plane = New Plane(
            New Point3D(extLine1.X, extLine1.Y, 0),
            axisX,
            axisY
        )
        ' Zero extension and offset make the extension lines start exactly at the measured points
        ' without overshooting the dimension line.
        Dim linDim = New LinearDim(
            plane,
            extLine1,
            extLine2,
            dimLinePos,
            textHeight
            ) With {
            .ExtLineExt = 0,
            .ExtLineOffset = 0
            }

        linDim.TextGap = 50.0
        Return linDim
    End Function

    ''' <summary>
    ''' Copies the shape's pin point into the layout object's position in millimetres; polygons are
    ''' rejected before any cell is read.
    ''' </summary>
    Private Sub SyncPos(lo As ILayoutObject, shp As Microsoft.Office.Interop.Visio.Shape)
        If lo.VistableType = "Polygon" Then
            Throw New InvalidOperationException("must not be used for polygon")
        End If
        Dim ipt As IPositionType = lo.AsPositionType
        Dim pinX As Double?
        Dim pinY As Double?

        ' Cached cell results are used first, and each value that is still missing falls back to
        ' the live Visio cell on its own.
        Dim sp = GetVisioCellResult(shp.ID)
        If sp IsNot Nothing Then
            pinX = sp.PinX
            pinY = sp.PinY
        End If

        If Not pinX.HasValue Then
            pinX = shp.CellsU("pinx").ResultIU
        End If

        If Not pinY.HasValue Then
            pinY = shp.CellsU("piny").ResultIU
        End If

        Dim layoutPos As Valvato.Vistable.TypeLibrary.Position = GetPositionMillimeters(pinX.Value, pinY.Value)
        ipt.PosX = layoutPos.X
        ipt.PosY = layoutPos.Y
    End Sub

    ''' <summary>
    ''' Copies the shape's width and height in millimetres into the layout object, using the same
    ''' cache-then-cell fallback as SyncPos.
    ''' </summary>
    Private Sub SyncSize(lo As ILayoutObject, shp As Microsoft.Office.Interop.Visio.Shape)
        Dim width As Double?
        Dim height As Double?

        Dim sp = GetVisioCellResult(shp.ID)
        If sp IsNot Nothing Then
            width = sp.Width
            height = sp.Height
        End If

        If Not width.HasValue Then
            width = shp.CellsU("width").ResultIU
        End If

        If Not height.HasValue Then
            height = shp.CellsU("height").ResultIU
        End If

        Dim dimensionType As IDimensionType = lo.AsDimensionType
        Dim layoutSize As Valvato.Vistable.TypeLibrary.Position = GetPositionMillimeters(width.Value, height.Value)

        ' Sizes are clamped to at least 1 mm, so a zero-size shape yields 1 × 1. ConvertDxfObjects
        ' treats a 1 as a sign that the rear shape had no usable size.
        If layoutSize.X < 1 Then
            layoutSize.X = 1
        End If

        If layoutSize.Y < 1 Then
            layoutSize.Y = 1
        End If

        ' Visio height maps to Length and Visio width maps to Width.
        dimensionType.Length = layoutSize.Y.Value
        dimensionType.Width = layoutSize.X.Value
    End Sub

    ''' <summary>
    ''' Copies the shape's rotation into the layout object, converting the Visio angle from radians
    ''' to degrees.
    ''' </summary>
    Private Sub SyncRotation(lo As ILayoutObject, shp As Microsoft.Office.Interop.Visio.Shape)
        Dim angle As Double?
        Dim sp = GetVisioCellResult(shp.ID)
        If sp IsNot Nothing Then
            angle = sp.Angle
        End If
        If Not angle.HasValue Then
            angle = shp.CellsU("angle").ResultIU
        End If

        Dim dimensionType As IDimensionType = lo.AsDimensionType
        dimensionType.Angle = Utility.RadToDeg(angle.Value)
    End Sub

    ''' <summary>
    ''' Writes the Visio fill colour back into Color2D, but only when it differs from the layout
    ''' colour in R, G or B.
    ''' </summary>
    Private Sub SyncColor(lo As ILayoutObject, shp As Microsoft.Office.Interop.Visio.Shape)
        Dim layoutColor = HexToColor(lo.Color2D)

        Dim rgb = shp.CellsU("fillforegnd").FormulaU
        Dim visioFillColor As String
        ' Only formulas that contain an RGB(...) expression can be parsed. Anything else, such as
        ' a theme or index reference, is logged and leaves the colour unchanged.
        If Not rgb.Contains("RGB") Then
            Log($"{lo.Guid.ToString}: {"unable to sync with visio color"} {rgb}")
            Exit Sub
        Else
            ' Takes the text from "RGB" onwards so that any wrapping formula text before it is
            ' dropped.
            visioFillColor = rgb.Substring(rgb.IndexOf("RGB"))
        End If


        Dim t = GetColorRgb(visioFillColor)
        Dim visioColor = Color.FromArgb(0, t.Item1, t.Item2, t.Item3)

        If layoutColor.R <> visioColor.R OrElse
           layoutColor.G <> visioColor.G OrElse
           layoutColor.B <> visioColor.B Then
            ' Information.RGB packs the channels into a Win32 colour integer, which Win32ToHex
            ' turns into the stored hex form.
            Dim c = Information.RGB(visioColor.R, visioColor.G, visioColor.B)
            lo.Color2D = Win32ToHex(c)
        End If
    End Sub

    ''' <summary>
    ''' Objects without a valid group are queued for deletion. For each valid group, one object is
    ''' kept (shLo), and the matched front and rear objects are merged into it and then queued for
    ''' deletion.
    ''' </summary>
    Private Sub ConvertDxfObjects(layoutObjects As ILayoutObjectCollection, page As Microsoft.Office.Interop.Visio.Page, workdir As String)
        Dim deleteObjs = New List(Of ILayoutObject)
        Dim addObjs = New List(Of ILayoutObject)

        For Each dxfObject As Valvato.Vistable.Model.DxfObject In layoutObjects.OfType(Of Valvato.Vistable.Model.DxfObject)
            Dim shape As Microsoft.Office.Interop.Visio.Shape = Nothing
            Try
                ' The group is looked up by the object's GUID in upper case inside braces; the
                ' indexer throws when no such shape exists, leaving shape Nothing.
                shape = page.Shapes($"{{{dxfObject.Guid.ToString.ToUpper}}}")
            Catch ex As Exception
                'nothing todo
            End Try
            ' A valid group sits directly on the page, is a group, and has exactly two children.
            If shape Is Nothing OrElse shape.Parent IsNot shape.ContainingPage OrElse shape.Type <> Visio.VisShapeTypes.visTypeGroup OrElse shape.Shapes.Count <> 2 Then
                'no dxf group ...
                deleteObjs.Add(dxfObject)
                Continue For
            End If
            Dim front = shape.Shapes(1)
            Dim rear = shape.Shapes(2)

            ' The front object is matched by ClusterId against the group name, and the rear object
            ' by ClusterId against the front shape's ID. The kept object is matched by MasterId
            ' against the rear shape's universal name, falling back to the front object.
            Dim shFront = layoutObjects.OfType(Of Valvato.Vistable.Model.DxfObject).Where(Function(d) d.ClusterId = shape.Name).FirstOrDefault
            Dim shRear = layoutObjects.OfType(Of Valvato.Vistable.Model.DxfObject).Where(Function(d) d.ClusterId = front.ID.ToString()).FirstOrDefault
            Dim shLo = layoutObjects.OfType(Of Valvato.Vistable.Model.DxfObject).Where(Function(d) d.MasterId.ToString = rear.NameU).FirstOrDefault

            If shLo Is Nothing AndAlso shFront IsNot Nothing Then
                shLo = shFront
            End If

            If shLo Is Nothing Then
                Log($"dxf recovery failed: unable to find sub layout object {rear.Name}")
                deleteObjs.Add(dxfObject)
                Continue For
            End If

            ' A placeholder proxy is attached so the position and dimension views used by the Sync
            ' helpers have something to work on.
            If shLo.Proxy Is Nothing Then
                shLo.Proxy = New DummyProxy(shLo.VistableType)
            End If

            ' Ungrouping dissolves the group, while the front and rear shape references stay
            ' usable for syncing.
            shape.Ungroup()

            SyncPos(shLo, rear)
            SyncRotation(shLo, rear)

            ' A zero width means no stored size, so the front shape's size is taken. Otherwise the
            ' rear shape is tried first, and the front is used when the rear clamps to 1 in either
            ' direction.
            If shLo.Width = 0 Then
                SyncSize(shLo, front)
            Else
                Dim width = shLo.Width
                Dim length = shLo.Length

                SyncSize(shLo, rear)
                If shLo.Width = 1 OrElse shLo.Length = 1 Then
                    SyncSize(shLo, front)
                End If
            End If

            'determine best original size and layer candidate
            Dim layernames = New List(Of String)
            Dim originalSizes = New List(Of Cartesian3Dimension)

            If shFront IsNot Nothing Then
                originalSizes.Add(shFront.OriginalSize)
                layernames.Add(shFront.Layer.Name)
            End If

            If shRear IsNot Nothing Then
                originalSizes.Add(shRear.OriginalSize)
                layernames.Add(shRear.Layer.Name)
            End If

            If shLo IsNot Nothing Then
                originalSizes.Add(shLo.OriginalSize)
                layernames.Add(shLo.Layer.Name)
            End If

            ' Candidates are checked in the order front, rear, kept object; the first with a
            ' positive width wins.
            Dim originalSize As Cartesian3Dimension = originalSizes.Where(Function(so) so.Width > 0).FirstOrDefault
            ' Prefers the first non-blank layer name that does not match "CAD-Zeichnung" ignoring
            ' case. If there is none, the first name is used, and if there are no names at all,
            ' the name is "CAD-Zeichnung".
            Dim layername = layernames.Where(Function(l) Not String.IsNullOrWhiteSpace(l) AndAlso l.ToLowerInvariant <> "CAD-Zeichnung".ToLowerInvariant).FirstOrDefault

            If layername Is Nothing Then
                layername = layernames.FirstOrDefault
            End If
            If layername Is Nothing Then
                layername = "CAD-Zeichnung"
            End If

            Dim fixedLayerName = FixLayerName(layername)
            If fixedLayerName <> layername Then
                Log($"{shLo.Guid.ToString}: {"changed layername"} {layername} => {fixedLayerName}")
                layername = fixedLayerName
            End If
            shLo.Layer = New LayerImplementation(layername)


            ' FirstOrDefault returns the default value when no candidate has a width, and in that
            ' case the existing OriginalSize is kept.
            If Not originalSize.Equals(CType(Nothing, Cartesian3Dimension)) Then
                shLo.OriginalSize = originalSize
            End If

            addObjs.Add(shLo)
            Log("valid dxf object: " & shLo.Guid.ToString)

            'merge files
            If shFront IsNot Nothing Then
                ' Blank paths are dropped before merging. Front files are copied only when the
                ' front object is a different object from the kept one.
                shFront.Files.RemoveAll(Function(fa) fa.Path.Trim.Length = 0)

                If shFront.Files.Count > 0 AndAlso shFront IsNot shLo Then
                    shLo.Files.AddRange(shFront.Files)
                    If shFront.MasterId <> Guid.Empty Then
                        shLo.MasterId = shFront.MasterId
                    End If
                End If

                ' The front object is queued for deletion even when it is the kept object. The add
                ' pass below puts it back, at the end of the collection.
                deleteObjs.Add(shFront)
            End If

            If shRear IsNot Nothing Then
                shRear.Files.RemoveAll(Function(fa) fa.Path.Trim.Length = 0)
                If shRear.Files.Count > 0 Then
                    shLo.Files.AddRange(shRear.Files)
                    ' MasterId is set from the front and then from the rear, so the rear's id wins
                    ' when both have files and a non-empty id.
                    If shRear.MasterId <> Guid.Empty Then
                        shLo.MasterId = shRear.MasterId
                    End If
                End If


                deleteObjs.Add(shRear)
            End If
        Next

        ' Deletion runs after the loop, because removing entries while OfType enumerates the
        ' collection would break the enumeration.
        For Each dxf As ILayoutObject In deleteObjs
            If layoutObjects.Contains(dxf) Then
                Log("invalid dxf object: " & dxf.Guid.ToString)
                layoutObjects.Remove(dxf)
            End If
        Next

        For Each obj In addObjs
            If layoutObjects.Contains(obj) Then Continue For
            Log("recovered dxf object: " & obj.Guid.ToString)
            CType(obj, IFileAssetType).Files.RemoveAll(Function(f) String.IsNullOrWhiteSpace(f.Path))
            ' A first file path longer than 100 characters is moved on disk to a name cut to 100
            ' characters plus the original extension, and the stored path becomes that new file
            ' name. Both paths lie under the object's MasterId folder.
            If CType(obj, IFileAssetType).Files.Count > 0 AndAlso
                CType(obj, IFileAssetType).Files.First.Path.Length > 100 Then
                'path => rename with file delta
                Dim source = Path.Combine(Me(workdir), CType(obj, Valvato.Vistable.Model.DxfObject).MasterId.ToString, CType(obj, IFileAssetType).Files.First.Path)
                Dim target = Path.Combine(Me(workdir), CType(obj, Valvato.Vistable.Model.DxfObject).MasterId.ToString, Path.GetFileNameWithoutExtension(CType(obj, IFileAssetType).Files.First.Path).Substring(0, 100) & Path.GetExtension(CType(obj, IFileAssetType).Files.First.Path))
                CType(obj, IFileAssetType).Files.First.Path = Path.GetFileName(target)
                File.Move(source, target)
            End If

            layoutObjects.Add(obj)
        Next

    End Sub

#End Region

    ''' <summary>
    ''' Returns the DWG file paths written for the given item ids. Each item first gets a chance to
    ''' be converted directly from embedded foreign data, and the rest are exported in batches
    ''' through Visio.
    ''' </summary>
    Private Function ExportShapesToNamedBlocks(items As List(Of Guid), page As Microsoft.Office.Interop.Visio.Page) As List(Of String)
        Dim dwgFiles As New List(Of String)
        Dim numTotal = items.Count
        Dim numCompleted = 0
        Dim numBlock = 0
        Dim dictShapes = New Dictionary(Of Guid, Microsoft.Office.Interop.Visio.Shape)

        For Each itemId In items

            numCompleted += 1
            Dim shape As Microsoft.Office.Interop.Visio.Shape = Nothing
            Try
                ' Shapes come from the _dictShapes field; an unknown id throws, and the item is
                ' then logged and skipped.
                shape = _dictShapes(itemId).Item2

            Catch ex As Exception

            End Try

            If shape Is Nothing Then
                Log($"shape not found, cannot extract: {itemId.ToString}")
                Continue For
            End If

            ' Rotation is reset to zero before export, so the exported geometry is unrotated.
            shape.CellsU("angle").ResultIUForce = 0.0

            ReportProgress(numCompleted / numTotal * 100)
            Dim isFixed = False
            For Each child As Visio.Shape In shape.Shapes
                ' Only the first child with this foreign type is handled, because of the Exit For
                ' below. A match marks the item as fixed so it is not exported through Visio
                ' again.
                If child.ForeignType = -32256 Then
                    Debug.WriteLine("type: ole")
                    Log($"trying to restore {shape.Name} via ole container")
                    If System.Diagnostics.Debugger.IsAttached Then
                        MsgBox($"{shape.Name} via ole container")
                    End If

                    isFixed = True

                    Using strm = New MemoryStream(child.ForeignData)
                        ' The foreign data is opened as a compound file, and its "Contents" stream
                        ' is read into memory and parsed by ReadAutodesk.
                        Dim document As RootStorage = RootStorage.Open(strm)
                        Dim c As CfbStream = document.OpenStream("Contents")
                        Dim b(c.Length) As Byte
                        c.Read(b, 0, c.Length)
                        Using sx As New MemoryStream(b)
                            Dim reader As New ReadAutodesk(sx, Nothing, , True)

                            ' Runs the import
                            reader.DoWork()
                            Dim entities As List(Of Entity) = reader.Entities.ToList
                            Dim blocks = reader.Blocks.ToList
                            ' The block name is the first 31 characters of the 36-character
                            ' upper-case GUID string.
                            Dim blockName As String = itemId.ToString.ToUpper.Substring(0, 31)
                            Dim blk As Block = New Block(blockName)
                            blk.Entities.AddRange(entities)
                            blocks.Add(blk)

                            ' The reader's layers and blocks, plus the new block, are written to a
                            ' uniquely named DWG in the shared temp folder "vtlconverterextract".
                            ' The file is returned only if it exists afterwards.
                            Dim wdParams = New WriteAutodeskParams(Nothing, reader.Layers, New BlockKeyedCollection(blocks))
                            Dim dwgWriter = New WriteAutodesk(wdParams, Path.Combine(Path.GetTempPath, "vtlconverterextract", $"{Guid.NewGuid.ToString}.dwg"))
                            IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(dwgWriter.FileName))
                            dwgWriter.DoWork()


                            If File.Exists(dwgWriter.FileName) Then
                                dwgFiles.Add(dwgWriter.FileName)

                            End If

                        End Using
                    End Using
                    Exit For


                End If
            Next

            If Not isFixed Then
                dictShapes.Add(itemId, shape)
            End If


        Next

        ' Up to 25 shapes are exported per batch. When there are fewer than 0.2 items per MB of
        ' VTL file, each shape gets its own batch. For example, 10 items at 100 MB gives 0.1, so
        ' the limit is 1, while 30 items at 50 MB gives 0.6, so the limit is 25.
        Const blockLimit = 25
        Dim fixedLimit = blockLimit
        If items.Count / VtlFileSizeMB < 0.2 Then
            fixedLimit = 1
        End If

        ' Used only for progress reporting; for example, 60 shapes with a limit of 25 gives 3
        ' steps.
        Dim numSteps = Math.Ceiling(dictShapes.Count / fixedLimit)
        Dim curStep = 0
        While dictShapes.Count > 0
            curStep += 1
            ' ToList copies the batch, so removing its keys from dictShapes inside the loop does
            ' not disturb the enumeration.
            Dim shapes = dictShapes.Take(fixedLimit).ToList
            Dim masterdoc = page.Application.Documents.AddEx("", Visio.VisMeasurementSystem.visMSMetric, Nothing)
            Dim totalDraws = shapes.Count
            Dim completeDraws = 0
            For Each pair In shapes
                completeDraws += 1
                dictShapes.Remove(pair.Key)
                ' Each shape becomes a master named with its full GUID. An instance is dropped on
                ' the first page and deleted straight away, which leaves the master in the
                ' document.
                Dim blockMaster = masterdoc.Masters.Drop(pair.Value, 0, 0)
                blockMaster.Name = pair.Key.ToString
                masterdoc.Pages.Item(1).Drop(blockMaster, 0.0, 0.0).Delete()
                ReportProgress(completeDraws / totalDraws * 100)
            Next

            Dim dwgFile = Path.Combine(Path.GetTempPath, "vtlconverterextract", $"{System.Guid.NewGuid.ToString}.dwg")
            IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(dwgFile))
            Try
                ' The add-on writes the DWG. On failure the error is logged and the exit code is
                ' set to 1, but the path is still added to the result.
                page.Application.Addons.Item("Export to AutoCAD DWG").Run(dwgFile)
            Catch ex As Exception
                Log(ex.ToString)
                Environment.ExitCode = 1
            End Try

            ' Marking the document as saved lets Close discard it without a save prompt.
            masterdoc.Saved = True
            masterdoc.Close()

            dwgFiles.Add(dwgFile)

            ReportProgress(curStep / numSteps * 100)
        End While


        Return dwgFiles
    End Function

End Class
