' Converts content from a Visio drawing page into layout model objects and fixes up a serialized
' production document in the output folder. ConvertNetworks, ConvertDimensionings and ConvertInk
' each read the shapes on one named layer, and all of them turn Visio internal coordinates into
' whole millimetres through GetPositionMillimeters. GetGluedObjectInfo resolves what each end of a
' one-dimensional shape is glued to, and both networks and dimensionings rely on it. Inside
' ConvertNetworks the order matters: nodes are built first, then edges are linked to those nodes,
' then reversed edge pairs are merged. FixResourceGuids works on its own; it rereads and may
' rewrite the platin_v1.xml file.
Imports System.IO
Imports System.Drawing
Imports System.Xml
Imports Microsoft.Office.Interop
Imports Valvato.Vistable.Model
Imports Valvato.Core
Imports Valvato.Logix.Model
Imports Valvato.Vistable.TypeLibrary
Imports Valvato.Vistable.TypeLibrary.LayoutObjectTypes
Imports devDept.Eyeshot
Imports devDept.Eyeshot.Entities
Imports devDept.Geometry
Imports System.Runtime.Serialization
Imports System.Runtime.Serialization.Json


Partial Public Class Converter


#Region "private consts"


#End Region

#Region "private members"

#End Region


#Region "changes"

    ''' <summary>
    ''' Repairs resource GUIDs in the serialized document so they point at objects in the given
    ''' layout. A resource whose GUID matches no layout object gets the GUID of the layout object
    ''' with the same name. The file is written back only if at least one GUID changed.
    ''' </summary>
    Private Sub FixResourceGuids(layout As Valvato.Vistable.TypeLibrary.LayoutObjectTypes.ILayout, outputDir As String)
        Dim platinFilePath As String = Path.Combine(outputDir, "platin_v1.xml")

        ' When platin_v1.xml is absent the method does nothing, and the layout is never touched.
        If File.Exists(platinFilePath) Then
            Dim platinDocument As Valvato.Logix.Model.Document

            Using sr As New StreamReader(platinFilePath)
                Dim serializer As New DataContractSerializer(GetType(Valvato.Logix.Model.Document))
                Dim reader = System.Xml.XmlReader.Create(sr)
                platinDocument = serializer.ReadObject(reader)
                sr.Close()
            End Using

            ' Keyed by the original GUID, so a resource used by several operations is collected
            ' and logged once. Its GUID is reassigned on the first Resource object seen with that
            ' GUID.
            Dim unmatchedResources As New Dictionary(Of Guid, Resource)
            For Each pl As ProductLine In platinDocument.ProductionProgram.ProductLines
                For Each op As Operation In pl.Operations
                    If op.Resource IsNot Nothing Then

                        ' Copied into a local so the lambda captures this iteration's operation
                        ' rather than the loop variable.
                        Dim op1 = op
                        If Not layout.Objects.Any(Function(lo) lo.Guid.Equals(op1.Resource.GUID)) Then

                            If Not unmatchedResources.ContainsKey(op.Resource.GUID) Then
                                unmatchedResources.Add(op.Resource.GUID, op.Resource)
                            End If
                        End If
                    End If
                Next
            Next

            Dim changesDone As Boolean = False
            For Each unmatchedResource In unmatchedResources.Values
                ' Matching is by exact, case-sensitive name equality, and the first named layout
                ' object wins. When no name matches, only a warning is logged and the resource
                ' keeps its old GUID.
                Dim lo = layout.Objects.OfType(Of Valvato.Vistable.TypeLibrary.Primitives.INamedType).Where(Function(l) l.Name.Equals(unmatchedResource.Name)).FirstOrDefault
                If lo IsNot Nothing Then
                    Dim oldResGuid = unmatchedResource.GUID
                    ' CType throws InvalidCastException if the name-matched object is not a
                    ' PhysicalLayoutObject.
                    unmatchedResource.GUID = CType(lo, PhysicalLayoutObject).Guid
                    Log("changed invalid resource guid " + oldResGuid.ToString + " to a valid value: " + unmatchedResource.GUID.ToString)
                    changesDone = True
                Else
                    Log("WARNING: unable to change resource guid to a valid value: " + unmatchedResource.GUID.ToString)
                End If
            Next

            ' The existing file is deleted and then recreated with indented XML, which is the
            ' whole in-memory document including the changed GUIDs.
            If changesDone Then

                'write document
                If File.Exists(platinFilePath) Then
                    File.Delete(platinFilePath)
                End If

                Dim serializer As New DataContractSerializer(GetType(Valvato.Logix.Model.Document))
                Using writer = XmlWriter.Create(platinFilePath, New XmlWriterSettings() With {.Indent = True})
                    serializer.WriteObject(writer, platinDocument)
                End Using

            End If
        End If
    End Sub

    ''' <summary>
    ''' Scales the bitmap down to 16x16 and returns True only if every one of the 256 sampled pixels
    ''' has R, G and B equal to black. Alpha is ignored, so a transparent black pixel also counts as
    ''' black.
    ''' </summary>
    Private Function IsBlack(original As Bitmap) As Boolean

        Dim newBitmap As New Bitmap(original, New Size(16, 16))
        Dim lb As New LockBitmap(newBitmap)
        lb.LockBits()

        ' Loops run 1-based, and the pixel is read at i - 1, j - 1, so all coordinates from 0 to
        ' 15 are covered.
        For i As Integer = 1 To lb.Width
            For j As Integer = 1 To lb.Height
                Dim col As Color = lb.GetPixel(i - 1, j - 1)
                If col.R <> System.Windows.Media.Colors.Black.R OrElse col.G <> System.Windows.Media.Colors.Black.G OrElse col.B <> System.Windows.Media.Colors.Black.B Then
                    Return False
                End If
            Next
        Next

        lb.UnlockBits()

        Return True

    End Function

    ''' <summary>
    ''' Builds outputDir\MasterSubDirName\&lt;lowercased master GUID&gt;\fileName, so each master
    ''' gets its own folder of asset files.
    ''' </summary>
    Private Function GetAssetFileName(ByVal outputDir As String, ByVal masterId As Guid, ByVal fileName As String) As String
        Return Path.Combine(outputDir, MasterSubDirName, masterId.ToString.ToLower, fileName)
    End Function

#End Region

    ''' <summary>
    ''' Returns the top-level page shape names glued to the begin and end of a one-dimensional
    ''' shape, as Item1 and Item2. An unglued end yields an empty string, and a two-dimensional
    ''' shape is rejected with ArgumentException.
    ''' </summary>
    Public Function GetGluedObjectInfo(shp As Microsoft.Office.Interop.Visio.Shape) As Tuple(Of String, String)

        If shp.OneD = 0 Then
            Throw New ArgumentException("oneD shape required")
        End If

        Dim glueTarget1 As String = String.Empty
        Dim glueTarget2 As String = String.Empty
        Dim formula As String = shp.Cells("beginx").FormulaU

        Dim shapeGlued1 As Microsoft.Office.Interop.Visio.Shape = Nothing
        Dim shapeGlued2 As Microsoft.Office.Interop.Visio.Shape

        Try
            ' A BeginX formula that does not carry the glue prefix and "!" makes GetGlueTarget or
            ' the Shapes lookup throw. That case is treated as "not glued".
            shapeGlued1 = shp.ContainingPage.Shapes(GetGlueTarget(formula))
        Catch ex As Exception
            shapeGlued1 = Nothing
        End Try

        If shapeGlued1 IsNot Nothing Then
            ' Glue may attach to a sub-shape inside a group, so the walk climbs parents until it
            ' reaches a shape whose parent is the page. The name reported is therefore the
            ' outermost group's name.
            While shapeGlued1.Parent IsNot shapeGlued1.ContainingPage
                shapeGlued1 = shapeGlued1.Parent
            End While
            glueTarget1 = shapeGlued1.Name
        End If

        formula = shp.Cells("endx").FormulaU

        shapeGlued2 = Nothing

        Try
            shapeGlued2 = shp.ContainingPage.Shapes(GetGlueTarget(formula))
        Catch ex As Exception
            shapeGlued2 = Nothing
        End Try

        If shapeGlued2 IsNot Nothing Then
            While shapeGlued2.Parent IsNot shapeGlued2.ContainingPage
                shapeGlued2 = shapeGlued2.Parent
            End While

            glueTarget2 = shapeGlued2.Name
        End If

        Return Tuple.Create(glueTarget1, glueTarget2)

    End Function

    ''' <summary>
    ''' Extracts the sheet name between the glueIndicator prefix and the first "!" and strips
    ''' surrounding single quotes. For example, glueIndicator followed by 'Sheet.5'!Connections.X1
    ''' yields Sheet.5. Without a "!" the length passed to Substring is negative and the call
    ''' throws.
    ''' </summary>
    Private Function GetGlueTarget(formula As String) As String
        Dim target As String = formula.Substring(glueIndicator.Length, formula.IndexOf("!") - glueIndicator.Length)
        If target.StartsWith("'") Then
            target = target.Substring(1)
        End If
        If target.EndsWith("'") Then
            target = target.Substring(0, target.Length - 1)
        End If
        Return target
    End Function

    ''' <summary>
    ''' Returns everything after the first "!". If the formula has no "!", IndexOf gives -1, so the
    ''' whole formula comes back.
    ''' </summary>
    Private Function GetPositionCellName(formula As String) As String
        Return formula.Substring(formula.IndexOf("!") + 1)
    End Function


    ''' <summary>
    ''' Converts both coordinates to millimetres and rounds them to whole numbers with Math.Round's
    ''' default banker's rounding. For example, 12.5 mm becomes 12 and 13.5 mm becomes 14.
    ''' </summary>
    Private Function GetPositionMillimeters(visioValueX As Double, visioValueY As Double) As Position
        Return New Position(System.Math.Round(Units.InternalToMm(visioValueX), 0), System.Math.Round(Units.InternalToMm(visioValueY), 0))
    End Function

    Private Function GetPointMillimeters(visioValueX As Double, visioValueY As Double) As Point3D
        Dim position = GetPositionMillimeters(visioValueX, visioValueY)
        Return New Point3D(position.X.Value, position.Y.Value, 0)
    End Function

    ''' <summary>
    ''' Converts a Visio RGB(...) formula to a packed Win32 colour, red + green*256 + blue*65536,
    ''' before hex formatting. RGB(255,0,0) packs to 255.
    ''' </summary>
    Private Function GetColor(visioValue As String) As String
        Dim rgbValues As Tuple(Of Byte, Byte, Byte) = GetColorRGB(visioValue)
        Dim win32 = RGB(rgbValues.Item1, rgbValues.Item2, rgbValues.Item3)
        Return Win32ToHex(win32)

    End Function

    ''' <summary>
    ''' Any parse failure falls back to grey 200,200,200. Failures include fewer than three parts,
    ''' non-numeric text, values above 255, and formulas that are not a literal RGB(...).
    ''' </summary>
    Private Function GetColorRGB(visioValue As String) As Tuple(Of Byte, Byte, Byte)
        Try
            visioValue = visioValue.Replace("RGB", "")
            visioValue = visioValue.Replace("(", "")
            visioValue = visioValue.Replace(")", "")

            Dim cols = visioValue.Split(","c)
            Dim r = CByte(cols(0))
            Dim g = CByte(cols(1))
            Dim b = CByte(cols(2))

            Return Tuple.Create(r, g, b)
        Catch ex As Exception
            Return Tuple.Create(Of Byte, Byte, Byte)(200, 200, 200)
        End Try
    End Function

    ''' <summary>
    ''' Collects every ink stroke on the "Markup" layer as a polyline of page positions in
    ''' millimetres, and appends one list per stroke to inkList.
    ''' </summary>
    Private Sub ConvertInk(page As Microsoft.Office.Interop.Visio.Page, inkList As List(Of List(Of Position)))
        Dim sel As Microsoft.Office.Interop.Visio.Selection = page.CreateSelection(Visio.VisSelectionTypes.visSelTypeByLayer, Visio.VisSelectMode.visSelModeSkipSuper, "Markup")
        For Each markupShape As Microsoft.Office.Interop.Visio.Shape In sel
            For Each shape As Microsoft.Office.Interop.Visio.Shape In markupShape.Shapes
                Dim points(-1) As Double
                ' Fills a flat array of alternating x and y values in the sub-shape's local
                ' coordinates. A path with no points produces nothing.
                shape.Paths(1).Points(1, points)
                If points.Count > 0 Then

                    ' Ten doubles are five points, which is the size of a closed four-corner
                    ' outline.
                    If points.Length = 10 Then
                        Dim ptList As New List(Of Point3D)
                        For i As Integer = 1 To points.Count Step 2
                            ptList.Add(New Point3D(points(i - 1), points(i), 0))
                        Next
                        Dim min As New Point3D
                        Dim max As New Point3D
                        Utility.BoundingBox(ptList, min, max)

                        ' A five-point path whose bounding box matches the shape's own width and
                        ' height within 0.001 internal units is skipped, so only strokes that
                        ' differ from that outline are exported.
                        If System.Math.Abs((max.X - min.X) - shape.Cells("width").ResultIU) <= 0.001 AndAlso System.Math.Abs((max.Y - min.Y) - shape.Cells("height").ResultIU) <= 0.001 Then
                            Continue For
                        End If
                    End If


                    Dim list As New List(Of Position)
                    For i As Integer = 1 To points.Count Step 2
                        Dim x As Double, y As Double

                        ' Each pair is mapped to page coordinates through the containing markup
                        ' shape before it is converted to millimetres.
                        markupShape.XYToPage(points(i - 1), points(i), x, y)
                        Dim pos = GetPositionMillimeters(x, y)
                        list.Add(pos)
                    Next
                    inkList.Add(list)

                End If
            Next
        Next
    End Sub

    ''' <summary>
    ''' Builds network nodes and edges from the "Netz" layer and appends them to the nodes and edges
    ''' lists. Layout objects that these shapes replace are removed from layoutObjects.
    ''' </summary>
    Public Sub ConvertNetworks(page As Microsoft.Office.Interop.Visio.Page, layoutObjects As Valvato.Vistable.TypeLibrary.LayoutObjectTypes.ILayoutObjectCollection, ByRef nodes As List(Of Valvato.Vistable.TypeLibrary.LayoutObjectTypes.INode), ByRef edges As List(Of Valvato.Vistable.TypeLibrary.LayoutObjectTypes.IEdge))

        Dim sel As Microsoft.Office.Interop.Visio.Selection = page.CreateSelection(Visio.VisSelectionTypes.visSelTypeByLayer, Visio.VisSelectMode.visSelModeSkipSuper, "Netz")
        Dim edgeShapeList As New List(Of Microsoft.Office.Interop.Visio.Shape)
        Dim nodeShapeList As New List(Of Microsoft.Office.Interop.Visio.Shape)
        For Each shp As Microsoft.Office.Interop.Visio.Shape In sel
            ' One-dimensional shapes such as connectors become edges. Every other shape becomes a
            ' node.
            If shp.OneD <> 0 Then
                edgeShapeList.Add(shp)
            Else
                nodeShapeList.Add(shp)
            End If

        Next

        For Each nodeShape In nodeShapeList

            ' The shape's unique ID, created if missing, is both the node GUID and its
            ' LoiReference. The edge pass later finds nodes by this reference.
            Dim node As New NetworkNode(Guid.Parse(nodeShape.UniqueID(Visio.VisUniqueIDArgs.visGetOrMakeGUID)), "KNOTEN", Nothing)
            node.LoiReference = nodeShape.UniqueID(Visio.VisUniqueIDArgs.visGetOrMakeGUID)

            ' A network name from the shape's user cell is used as is. A name taken from an
            ' existing layout object goes through RenameNetwork. A node that has neither is logged
            ' and skipped.
            If nodeShape.CellExists("user.netzname", Visio.VisExistsFlags.visExistsAnywhere) <> 0 Then
                node.NetworkName = nodeShape.Cells("user.netzname").ResultStr(0)
            Else
                Dim lo As Valvato.Vistable.TypeLibrary.LayoutObjectTypes.ILayoutObject = layoutObjects.Where(Function(lo1) lo1.LoiReference = nodeShape.UniqueID(Visio.VisUniqueIDArgs.visGetOrMakeGUID)).FirstOrDefault
                If lo Is Nothing Then
                    Log("invalid node found (no netzname and no existing lo): " & nodeShape.UniqueID(Visio.VisUniqueIDArgs.visGetOrMakeGUID))
                    Continue For
                Else
                    node.NetworkName = RenameNetwork(DirectCast(lo, Valvato.Vistable.TypeLibrary.LayoutObjectTypes.INetworkObject).NetworkName)
                    ' The matched layout object is removed so it is not exported again next to the
                    ' new node.
                    layoutObjects.Remove(lo)
                End If
            End If

            Dim position As Position = GetPositionMillimeters(nodeShape.Cells("pinx").ResultIU, nodeShape.Cells("piny").ResultIU)
            node.PosX = CInt(position.X.Value)
            node.PosY = CInt(position.Y.Value)
            node.PosZ = 0
            node.Color2D = GetColor(nodeShape.Cells("fillforegnd").FormulaU)
            nodes.Add(node)
        Next

        ' Edges are processed after all nodes exist, because each one is linked by looking its
        ' glued shapes up in nodes.
        For Each edgeShape In edgeShapeList

            Dim glueInfo = GetGluedObjectInfo(edgeShape)
            Dim nodeIdSource As String = glueInfo.Item1
            Dim nodeIdSink As String = glueInfo.Item2

            ' Both ends must be glued. An edge that is dangling at either end is logged and
            ' dropped.
            If String.IsNullOrWhiteSpace(nodeIdSource) OrElse String.IsNullOrWhiteSpace(nodeIdSink) Then
                Log("invalid edge found: " & edgeShape.UniqueID(Visio.VisUniqueIDArgs.visGetOrMakeGUID))
                Continue For
            End If


            Dim edgeId As Guid = Guid.Parse(edgeShape.UniqueID(Visio.VisUniqueIDArgs.visGetOrMakeGUID))

            Dim netName As String = ""
            If edgeShape.CellExists("user.netzname", Visio.VisExistsFlags.visExistsAnywhere) <> 0 Then
                netName = RenameNetwork(edgeShape.Cells("user.netzname").ResultStr(0))
            Else
                Dim lo As Valvato.Vistable.TypeLibrary.LayoutObjectTypes.ILayoutObject = layoutObjects.Where(Function(lo1) lo1.LoiReference = edgeShape.UniqueID(Visio.VisUniqueIDArgs.visGetOrMakeGUID)).FirstOrDefault
                If lo Is Nothing Then
                    Log("invalid edge found (no netzname and no existing lo): " & edgeShape.UniqueID(Visio.VisUniqueIDArgs.visGetOrMakeGUID))
                    Continue For
                Else
                    netName = RenameNetwork(DirectCast(lo, Valvato.Vistable.TypeLibrary.LayoutObjectTypes.INetworkObject).NetworkName)
                    layoutObjects.Remove(lo)
                End If
            End If
            ' Glue names are turned into shape unique IDs, which is the same form stored in each
            ' node's LoiReference.
            Dim uidNodeSource As String = page.Shapes(nodeIdSource).UniqueID(Visio.VisUniqueIDArgs.visGetOrMakeGUID)
            Dim uidNodeSink As String = page.Shapes(nodeIdSink).UniqueID(Visio.VisUniqueIDArgs.visGetOrMakeGUID)

            Dim nodeSource As INode = nodes.Where(Function(n) n.LoiReference = uidNodeSource).FirstOrDefault
            Dim nodeSink As INode = nodes.Where(Function(n) n.LoiReference = uidNodeSink).FirstOrDefault

            ' An edge whose end shape did not become a node, for example a shape off the layer or
            ' a skipped node, is dropped.
            If nodeSource Is Nothing OrElse nodeSink Is Nothing Then
                Log("invalid edge found (no source node or no sink node): " & edgeShape.UniqueID(Visio.VisUniqueIDArgs.visGetOrMakeGUID))
                Continue For
            End If

            Dim edge As New NetworkEdge(nodeSource, nodeSink, netName, edgeId, "KANTE", Nothing)
            edge.Color2D = GetColor(edgeShape.Cells("fillforegnd").FormulaU)
            edge.Direction = EdgeDirections.NONE

            edges.Add(edge)
        Next

        ' Merges reversed pairs into one two-way edge. For A→B and B→A, A→B is marked
        ' BOTH_DIRECTIONS and B→A is queued. When the loop reaches B→A it is already queued, so it
        ' is skipped.
        Dim opposites As New List(Of IEdge)

        For Each edge In edges
            If Not opposites.Contains(edge) Then
                Dim oppositeEdge As IEdge = edges.Where(Function(e) e.SourceGuid.Equals(edge.TargetGuid) AndAlso e.TargetGuid.Equals(edge.SourceGuid)).FirstOrDefault
                If oppositeEdge IsNot Nothing Then
                    opposites.Add(oppositeEdge)
                    edge.Direction = EdgeDirections.BOTH_DIRECTIONS
                End If
            End If
        Next

        ' Queued edges are removed only after the loop, because the list cannot be changed while
        ' For Each is enumerating it.
        For Each e In opposites
            edges.Remove(e)
        Next

    End Sub

    ''' <summary>
    ''' Turns each shape on the "Bemaßung" layer into an Eyeshot LinearDim, keyed by the shape's
    ''' unique GUID. It also registers a Measurement with the same GUID that refers to the layout
    ''' objects glued at its ends.
    ''' </summary>
    Private Sub ConvertDimensionings(page As Microsoft.Office.Interop.Visio.Page, los As List(Of IPhysicalLayoutObject), dimensionings As Dictionary(Of Guid, LinearDim))

        Dim sel As Microsoft.Office.Interop.Visio.Selection = page.CreateSelection(Visio.VisSelectionTypes.visSelTypeByLayer, Visio.VisSelectMode.visSelModeSkipSuper, "Bemaßung")

        For Each shape As Microsoft.Office.Interop.Visio.Shape In sel

            Dim startPt = GetPointMillimeters(shape.Cells("beginx").ResultIU, shape.Cells("beginy").ResultIU)
            Dim endPt = GetPointMillimeters(shape.Cells("endx").ResultIU, shape.Cells("endy").ResultIU)


            ' Control rows visRowControl and visRowControl + 1 hold the two control points. They
            ' are read in shape-local units and then mapped to page millimetres.
            Dim lppX = shape.CellsSRC(Visio.VisSectionIndices.visSectionControls, Visio.VisRowIndices.visRowControl, Visio.VisCellIndices.visCtlX).ResultIU
            Dim lppY = shape.CellsSRC(Visio.VisSectionIndices.visSectionControls, Visio.VisRowIndices.visRowControl, Visio.VisCellIndices.visCtlY).ResultIU
            Dim rppX = shape.CellsSRC(Visio.VisSectionIndices.visSectionControls, Visio.VisRowIndices.visRowControl + 1, Visio.VisCellIndices.visCtlX).ResultIU
            Dim rppY = shape.CellsSRC(Visio.VisSectionIndices.visSectionControls, Visio.VisRowIndices.visRowControl + 1, Visio.VisCellIndices.visCtlY).ResultIU
            Dim x, y As Double
            shape.XYToPage(lppX, lppY, x, y)
            Dim lpp = GetPointMillimeters(x, y)
            shape.XYToPage(rppX, rppY, x, y)
            Dim rpp = GetPointMillimeters(x, y)

            ' The text position is read by raw section, row and cell indices, then mapped to the
            ' page the same way.
            Dim textX = shape.CellsSRC(12, 2, 0).ResultIU
            Dim textY = shape.CellsSRC(12, 2, 1).ResultIU
            shape.XYToPage(textX, textY, x, y)
            Dim textPos = GetPointMillimeters(x, y)

            Dim type As MeasurementType
            Dim cellFormulaAngle As String = shape.Cells("angle").FormulaU.ToLower

            ' The angle formula is lowercased first. A GUARD(0 formula means horizontal, a
            ' GUARD(90 formula means vertical, and anything else means parallel.
            If cellFormulaAngle.Contains("guard(0") Then
                type = MeasurementType.HORIZONTAL
            ElseIf cellFormulaAngle.Contains("guard(90") Then
                type = MeasurementType.VERTICAL
            Else
                type = MeasurementType.PARALLEL
            End If


            ' The dimension line location is the midpoint between the text position and the first
            ' control point. For example, text at (0,0) and a control point at (100,40) give
            ' (50,20).
            Dim linDim = GetLinearDim(startPt, endPt, textPos + (lpp - textPos) / 2, type, GetFontSizeMillimeters(shape))
            Dim l = textPos.DistanceTo(lpp)

            ' Lengths in millimetres are displayed in metres to two decimals, so 1234 mm shows as
            ' 1.23 m.
            linDim.LinearScale = 0.001
            linDim.TextSuffix = " m"
            linDim.Precision = 2
            linDim.TextLocation = elementPositionType.Top
            linDim.LayerName = MeasurementLayerName3x
            linDim.ArrowheadSize = 300
            ' Dictionary.Add throws if the same shape GUID is added twice.
            dimensionings.Add(Guid.Parse(shape.UniqueID(Visio.VisUniqueIDArgs.visGetOrMakeGUID)), linDim)

            Dim glueInfo = GetGluedObjectInfo(shape)

            Dim m As New Measurement(Guid.Parse(shape.UniqueID(Visio.VisUniqueIDArgs.visGetOrMakeGUID)), Nothing)
            m.Type = type
            m.Proxy = New DummyProxy("PermanentMeasure")
            m.Layer = New Valvato.Vistable.TypeLibrary.LayerImplementation(MeasurementLayerName3x)

            ' The glued shape names are lowercased and compared with each layout object's
            ' LoiReference using exact Equals.
            Dim nodeSource As String = glueInfo.Item1.ToLower
            Dim nodeSink As String = glueInfo.Item2.ToLower


            Dim refLo As IPhysicalLayoutObject = Nothing
            If Not String.IsNullOrWhiteSpace(nodeSource) Then
                refLo = los.Where(Function(lo) lo.LoiReference.Equals(nodeSource)).FirstOrDefault
                If refLo IsNot Nothing Then
                    m.ReferenceGuid = refLo.Guid
                End If
            End If

            Dim targetLo As IPhysicalLayoutObject = Nothing
            If Not String.IsNullOrWhiteSpace(nodeSink) Then
                targetLo = los.Where(Function(lo) lo.LoiReference.Equals(nodeSink)).FirstOrDefault
                If targetLo IsNot Nothing Then
                    m.TargetGuid = targetLo.Guid
                End If
            End If


            ' When GetLinearDim returns the extension points in reverse order, they are put back
            ' as start and end. The reference and target GUIDs are then swapped, but each is
            ' overwritten only where the other end resolved to a layout object.
            If linDim.ExtLine1 <> startPt Then
                linDim.ExtLine2 = endPt
                linDim.ExtLine1 = startPt
                If targetLo IsNot Nothing Then
                    m.ReferenceGuid = targetLo.Guid
                End If
                If refLo IsNot Nothing Then
                    m.TargetGuid = refLo.Guid
                End If
            End If

            ' The measurement is added whether or not either end resolved to a layout object.
            AddToValidLayoutObjects(m)

        Next

    End Sub


End Class
