' Turns layout objects and external DXF file assets into Eyeshot block definitions and block
' references in the model passed as vpl. File assets are read once per distinct path, possibly
' reduced to their safety-layer geometry, relayered and recentred before being stored as blocks.
' Primitives, polygons and texts each get a block reference carrying a hidden GUID attribute, and
' every such reference goes through InsertBlockRefPrepare, which also renames the layers of the
' referenced block's entities. References are collected in a list and added to the model in one
' call at the end of each method.
Imports devDept.Eyeshot
Imports devDept.Eyeshot.Entities
Imports devDept.Eyeshot.Translators
Imports devDept.Geometry
Imports devDept.Geometry.Utility
Imports Valvato.Logix.Model.ColorTypes
Imports Valvato.Vistable.Model
Imports Valvato.Vistable.TypeLibrary
Imports Valvato.Vistable.TypeLibrary.LayoutObjectTypes
Imports Valvato.Vistable.TypeLibrary.Primitives
Imports System.Drawing
Imports System.IO
Imports System.Runtime.InteropServices.Marshal
Imports VtlConverter.BlockBuilderService
Imports VtlConverter.Converter

Partial Public Class Converter

    ''' <summary>
    ''' Key under which InsertBlockRefPrepare stores the layout object's GUID as a block reference
    ''' attribute; read through the VTT_GUID property.
    ''' </summary>
    Private _VTT_GUID As String = "VTT_GUID"

    ''' <summary>
    ''' calculates the bounding box of entities by computing the min max points which get recreated
    ''' the get bbax function does not account for arcs which have no start and min max points.
    ''' this can be problematic when the bbox determines the block centering
    ''' </summary>
    Private Function CalculateBBox(ents As List(Of Entity)) As Size3D

        Dim regenParams As New RegenParams(1)
        Dim minPoint As New Point3D
        Dim maxPoint As New Point3D

        ' Only entities whose box has not been computed are regenerated, so ComputeMinMax has
        ' bounds for every entity.
        For Each ent As Entity In ents.Where(Function(e) e.BoxMin Is Nothing)
            ent.Regen(regenParams)
        Next

        UtilityEx.ComputeMinMax(ents, minPoint, maxPoint)

        Return New Size3D(minPoint, maxPoint)

    End Function


    Private Function FixGeometry2DFileAsset(ra As ReadAutodesk) As Entity()

        Dim doFix As Boolean = False

        Dim fileName As String = Path.GetFileName(ra.FileName)
        If Path.GetExtension(fileName).ToLower = ".dxf" Then
            If fileName.StartsWith("_") AndAlso fileName.Length = 35 Then


                ' A 35-character name minus the leading underscore and the four-character ".dxf"
                ' leaves 30 characters; with the fixed six-character suffix that makes 36, the
                ' length of a hyphenated GUID string, which TryParse must accept before any repair
                ' is attempted.
                Dim extractedValue As String = fileName.Substring(1, fileName.Length - 5) & "6cbc27"
                Dim extractedGuid As New Guid
                If Guid.TryParse(extractedValue, extractedGuid) Then

                    ' The layer prefix test is case-insensitive, and every entity not on a safety
                    ' layer counts as resident content.
                    Dim entsSafety As List(Of Entity) = ra.Entities.Where(Function(ent) ent.LayerName.ToLower.StartsWith("valvato_vistable_safety".ToLower)).ToList
                    Dim entsResident As List(Of Entity) = ra.Entities.Except(entsSafety).ToList

                    ' Without both groups there is nothing to compare, so the entities are
                    ' returned as read.
                    If entsSafety.Count = 0 Then Return ra.Entities
                    If entsResident.Count = 0 Then Return ra.Entities

                    Dim sizeSafety As Size3D = CalculateBBox(entsSafety)
                    Dim sizeResident As Size3D = CalculateBBox(entsResident)

                    Dim difX As Double = Math.Abs(sizeSafety.X - sizeResident.X)
                    Dim difY As Double = Math.Abs(sizeSafety.Y - sizeResident.Y)

                    ' Example: safety 10 x 10 against resident 10.5 x 10 is within tolerance, so
                    ' the larger entity count decides; safety 5 x 10 against resident 8 x 10 is
                    ' not, and the smaller safety width triggers the repair.
                    If difX < 1 AndAlso difY < 1 Then
                        If entsSafety.Count > entsResident.Count Then doFix = True
                    Else
                        If sizeSafety.X < sizeResident.X OrElse sizeSafety.Y < sizeResident.Y Then doFix = True
                    End If

                    If doFix Then
                        Log($"corrupt file asset detected, fixing entities, keeping master and file untouched: {fileName}")

                        'do not fix the file itself
                        For Each ent In entsSafety
                            ' Moved to layer "0", these entities fail the safety prefix test in
                            ' WriteBlocksForExistingFiles and end up on "Default".
                            ent.LayerName = "0"
                        Next

                        ' Only the reader's in-memory blocks are cleared and only the safety
                        ' entities are returned; the file on disk is not written.
                        ra.Blocks.Clear()
                        Return entsSafety.ToArray

                    End If

                End If

            End If
        End If

        Return ra.Entities

    End Function


    Private Sub WriteBlocksForExistingFiles(filePathsExisting As Dictionary(Of Guid, String), vpl As Eyeshot.Model, blockbuilder As BlockBuilderService)

        ' Grouping by path means several GUIDs pointing at the same file yield a single block,
        ' named after the first GUID of the group.
        Dim filePathsGroups = filePathsExisting.GroupBy(Function(s) s.Value)

        For Each file In filePathsGroups
            Dim normalizedKey As String = NormalizeBlockName(file.First.Key.ToString)

            ' An existing block with that name is reused and the file is not read again.
            If Not vpl.Blocks.Contains(normalizedKey) Then

                Dim ra As New ReadAutodesk(file.First.Value, Nothing)
                Log("reading file asset: " & ra.FileName)
                ra.DoWork()
                ra.FillLayers(vpl)
                ra.FillHatchPatterns(vpl)

                'fixing file with saftey and file content at once bug
                Dim ents As Entity() = FixGeometry2DFileAsset(ra)

                Dim block As New Block(normalizedKey)
                For Each ent In ents
                    ' Safety layer names are collapsed to one canonical name; everything else goes
                    ' to "Default".
                    If ent.LayerName.ToLower.StartsWith("valvato_vistable_safety".ToLower) Then
                        ent.LayerName = "valvato_vistable_safety"
                    Else
                        ent.LayerName = "Default"
                    End If
                Next
                block.Entities.AddRange(ents)

                Dim bbox As New Point3D
                blockbuilder.GetBlockSizeMeters(vpl, block, bbox, True)
                ' The point filled by GetBlockSizeMeters is used as the offset to remove; for
                ' example (2.5, 0) shifts every entity by -2.5 in X, while offsets within 0.001 on
                ' both axes are left alone.
                If Math.Abs(bbox.X) > 0.001 OrElse Math.Abs(bbox.Y) > 0.001 Then 'only if bbox deviates from 0
                    Log("enforcing block centering: " & file.First.Value)
                    For Each ent As Entity In block.Entities

                        ent.Translate(-bbox.X, -bbox.Y)

                    Next
                End If

                vpl.Blocks.Add(block)

            End If

        Next

    End Sub

    Private Sub CreateBlockRefsForPrimitives(layoutObjects As IEnumerable(Of PhysicalLayoutObject), vpl As Eyeshot.Model)

        ' With no objects the method returns before the shared Area and Ellipse blocks are added
        ' to the model.
        If layoutObjects.Count = 0 Then Exit Sub

        Dim areaBlock As New Block(BlockNames.Area)
        ' The Area block gets no entities; only its base point is set.
        areaBlock.BasePoint = New Point3D(0.5, 0.5)
        If Not vpl.Blocks.Contains(areaBlock) Then vpl.Blocks.Add(areaBlock)

        Dim ellipseBlock As New Block(BlockNames.Ellipse)
        ' A circle of radius 0.5 spans one unit, so scaling the reference by width and length
        ' gives an ellipse of exactly those sizes.
        Dim Circle As New Circle(New Point3D(0, 0), 0.5)
        ellipseBlock.Entities.Add(Circle)
        If Not vpl.Blocks.Contains(ellipseBlock) Then vpl.Blocks.Add(ellipseBlock)

        Dim blockrefs As New List(Of BlockReference)

        ' Each distinct layer name is registered once before any reference is placed on it.
        Dim groups = layoutObjects.GroupBy(Function(lo) lo.Layer.Name)

        For Each group In groups
            AddAndReturnESLayer(vpl, group.Key)
        Next


        For Each lo In layoutObjects

            Dim loPos As IPositionType = lo.AsPositionType
            Dim loDim As IDimensionType = lo.AsDimensionType
            Dim blockName = ""
            Select Case lo.VistableType
                Case "Kreis"
                    blockName = BlockNames.Ellipse
                Case "Flaeche"
                    blockName = BlockNames.Area
                Case Else
                    ' Any other type aborts the whole call, so references built so far are never
                    ' added.
                    Throw New ArgumentException("wrong object type")
            End Select

            ' Objects with width or length below 1 are logged and skipped, and are not recorded as
            ' valid.
            If loDim.Width < 1 OrElse loDim.Length < 1 Then
                Log("invalid layout object with zero dimension: " & lo.Guid.ToString)
                Continue For
            End If

            AddToValidLayoutObjects(lo)
            If loDim.Width.Equals(0) OrElse loDim.Length.Equals(0) Then Throw New ArgumentException("scale must not be zero")
            ' Width scales X and length scales Y; the angle is stored in degrees and converted to
            ' radians.
            Dim br As New BlockReference(loPos.PosX, loPos.PosY, 0, blockName, loDim.Width, loDim.Length, 1, DegToRad(lo.AsDimensionType.Angle))
            InsertBlockRefPrepare(lo, br, vpl, lo.Layer.Name)
            blockrefs.Add(br)

        Next
        vpl.Entities.AddRange(blockrefs)

    End Sub

    Private Sub CreateBlockRefsForNgons(layoutObjects As IEnumerable(Of PhysicalLayoutObject), vpl As Eyeshot.Model)

        Dim blockrefs As New List(Of BlockReference)

        Dim groups = layoutObjects.GroupBy(Function(lo) lo.Layer.Name)

        For Each group In groups
            AddAndReturnESLayer(vpl, group.Key)
        Next

        For Each lo As PhysicalLayoutObject In layoutObjects
            ' Every object passed in must implement IPolygon, or the cast throws.
            Dim npoly = CType(lo, IPolygon)
            If npoly.VerticesRelative.Count = 0 Then
                Log("Skipping polygon without vertices: " & lo.AsNamedType.Name & " " & lo.Guid.ToString)
                Continue For
            End If

            ' A closing vertex equal to the first is dropped; for example (0,0),(1,0),(1,1),(0,0)
            ' becomes three vertices.
            If npoly.VerticesRelative.Last.X.Equals(npoly.VerticesRelative.First.X) Then
                If npoly.VerticesRelative.Last.Y.Equals(npoly.VerticesRelative.First.Y) Then
                    npoly.VerticesRelative.RemoveAt(npoly.VerticesRelative.Count - 1)
                End If
            End If

            For Each v In npoly.VerticesRelative
                v.Z = 0
            Next

            'remove footprint polygons
            If lo.Layer.Name = "x_FloorSpaceFootPrint" Then
                FfpPolygonList.Add(npoly)
                Continue For
            End If

            AddToValidLayoutObjects(lo)
            ' The block is named by the object's GUID and added without entities, so the reference
            ' below resolves by that name.
            Dim block As New Block(lo.Guid.ToString)
            vpl.Blocks.Add(block)

            Dim loPos As IPositionType = lo.AsPositionType

            ' Unlike primitives and texts, polygon references keep the object's Z position and are
            ' not scaled.
            Dim br As New BlockReference(loPos.PosX, loPos.PosY, loPos.PosZ, lo.Guid.ToString, DegToRad(lo.AsDimensionType.Angle))

            InsertBlockRefPrepare(lo, br, vpl, lo.Layer.Name)
            blockrefs.Add(br)

        Next

        vpl.Entities.AddRange(blockrefs)

    End Sub

    Private Sub CreateBlockRefsForTexts(layoutObjects As IEnumerable(Of TextField), vpl As Eyeshot.Model, blockBuilder As BlockBuilderService, fontSizes As Dictionary(Of Guid, Double))

        Dim blockrefs As New List(Of BlockReference)

        Dim groups = layoutObjects.GroupBy(Function(lo) lo.Layer.Name)

        For Each group In groups
            AddAndReturnESLayer(vpl, group.Key)
        Next

        For Each lo As TextField In layoutObjects

            Dim textLo As ITextField = lo
            Dim loPos As IPositionType = lo.AsPositionType
            Dim loDim As IDimensionType = lo.AsDimensionType

            ' Every text GUID must be a key in fontSizes; empty or whitespace captions and a font
            ' size of zero skip the object.
            If textLo.Text.Trim.Length = 0 OrElse fontSizes(lo.Guid).Equals(0.0) Then
                Log("invalid text object without caption: " & lo.Guid.ToString)
                Continue For
            End If

            AddToValidLayoutObjects(lo)
            Dim block As Block = blockBuilder.GetTextBlock(lo.Guid.ToString, textLo.Text, loDim.Width, Color.Black, fontSizes(lo.Guid), vpl)
            vpl.Blocks.Add(block)

            Dim br As New BlockReference(loPos.PosX, loPos.PosY, 0, lo.Guid.ToString, 1, 1, 1, DegToRad(lo.AsDimensionType.Angle))

            InsertBlockRefPrepare(lo, br, vpl, lo.Layer.Name)

            ' Texts are coloured per reference from the hexadecimal Color2D value rather than by
            ' layer.
            br.ColorMethod = colorMethodType.byEntity
            br.Color = HexToColor(lo.Color2D)

            blockrefs.Add(br)

        Next
        vpl.Entities.AddRange(blockrefs)

    End Sub


    Private Sub InsertBlockRefPrepare(lo As ILayoutObject, br As BlockReference, vpl As Eyeshot.Model, layerName As String)

        ' The GUID is stored as an invisible attribute so the reference can be traced back to its
        ' layout object.
        br.Attributes.Add(VTT_GUID, New AttributeReference(lo.Guid.ToString) With {.Visible = False})

        br.LayerName = layerName
        ' The entities belong to the block definition, which all references to that block share,
        ' so for the shared Area and Ellipse blocks the last reference prepared sets their layer
        ' names.
        For Each be In vpl.Blocks.Item(br.BlockName).Entities
            If be.LayerName.ToLower.StartsWith("valvato_vistable_safety".ToLower) Then
                be.LayerName = "valvato_vistable_safety"
            Else
                be.LayerName = layerName
            End If

        Next

    End Sub

    Private ReadOnly Property VTT_GUID As String
        Get
            Return _VTT_GUID
        End Get
    End Property

    ''' <summary>
    ''' Returns the stored ShapeProperties for the id, or Nothing when the id is absent from
    ''' _dictResults.
    ''' </summary>
    Public Function GetVisioCellResult(id As Integer) As ShapeProperties
        If _dictResults.ContainsKey(id) Then _
            Return _dictResults(id)
        Return Nothing
    End Function

End Class
