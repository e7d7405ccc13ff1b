' Turns imported Visio drawings into Eyeshot blocks and compares, names and annotates them.
' PostProcessVisioBlocks first drops paper-space blocks through CleanUpBlocks. It then strips
' multiline text and hatches from each remaining block, normalizes its name, moves its content to
' the origin and removes a surrounding frame rectangle. GetBlockName resolves a layout object's
' block name from the path maps and legacy folders and reads the shared _dictShapes map.
' BlockEntitiesAreEqual runs a chain of checks: CompareEntities, then CompareIfEqual, which joins
' AreEqualAttributes and AreEqual, and AreEqual calls CompareIfEqual again for the parts of
' composite curves. DrawDimensionings tags linear dimensions with XData and adds them to a model.
Imports devDept
Imports devDept.Eyeshot
Imports devDept.Eyeshot.Entities
Imports devDept.Eyeshot.Translators
Imports devDept.Geometry
Imports devDept.Graphics
Imports Microsoft.Office.Interop

Imports Valvato.EXE.ProgressBar
Imports Valvato.Vistable.BasicObjectProperties
Imports Valvato.Vistable.Model
Imports Valvato.Vistable.Repository
Imports Valvato.Vistable.Touch.UserCell
Imports Valvato.Vistable.TypeLibrary
Imports Valvato.Vistable.TypeLibrary.LayoutObjectTypes

Imports System.IO
Imports System.Runtime.Remoting
Imports System.Windows.Controls
Imports System.Windows.Forms
Imports System.Windows.Media

Partial Public Class Converter
    Private _dictResults As New Dictionary(Of Integer, ShapeProperties)
    ''' <summary>
    ''' Maps a layout object key to a Guid and Visio shape; GetBlockName swaps the key for Item1
    ''' when the two differ.
    ''' </summary>
    Private _dictShapes As New Dictionary(Of Guid, Tuple(Of Guid, Microsoft.Office.Interop.Visio.Shape))

    Private Const MasterSubDirName As String = "masters"

    Private _repoProviderInitialized As Boolean
    Private _IsBatchMode As Boolean
    Private _VtlFileSizeMB As Double
    Private glueIndicator As String = "PAR(PNT(".ToLower
    Private _vApp As Microsoft.Office.Interop.Visio.InvisibleApp
    Private _content As Object = ""
    Private _lastValue As Integer

    ''' <summary>
    ''' Ensures a valid block name for save to DXF/DWG by Eyeshot
    ''' </summary>
    ''' <param name="value"></param>
    ''' <returns></returns>
    Private Function NormalizeBlockName(value As String) As String
        ' Only one leading underscore is removed, then the text is lowercased and cut to 30
        ' characters. For example, "_PumpA" becomes "pumpa" and "__x" becomes "_x". A 36-character
        ' Guid string keeps only its first 30 characters.
        Dim result As String = value
        If result.StartsWith("_") Then
            result = result.Substring(1)
        End If
        result = result.ToLower

        If result.Length > 30 Then
            result = result.Substring(0, 30)
        End If
        Return result
    End Function

    Private Sub CleanUpBlocks(blocks As devDept.Eyeshot.BlockKeyedCollection)

        ' Matches are gathered first and removed in a second loop, because removing items from the
        ' collection inside its own For Each would invalidate the enumerator.
        Dim blocksToRemove As List(Of devDept.Eyeshot.Block) = New List(Of devDept.Eyeshot.Block)
        For Each block As devDept.Eyeshot.Block In blocks
            If block.Name.ToLower.Contains("paper_space") Then
                blocksToRemove.Add(block)
            End If
        Next

        For Each blockToRemove In blocksToRemove
            blocks.Remove(blockToRemove)
        Next
    End Sub

    Private Sub PostProcessVisioBlocks(model As Eyeshot.Model, blockbuilder As BlockBuilderService, blocks As Eyeshot.BlockKeyedCollection)

        ' Paper-space blocks are removed before the loop, so they are never renamed, translated or
        ' stripped.
        CleanUpBlocks(blocks)
        For Each visioBlock As devDept.Eyeshot.Block In blocks
            visioBlock.Entities.RemoveAll(Function(e) TypeOf e Is MultilineText)
            visioBlock.Entities.RemoveAll(Function(e) TypeOf e Is Hatch)

            ' Renaming happens before sizing, so GetBlockSizeMeters and later lookups see the
            ' normalized name.
            visioBlock.Name = NormalizeBlockName(visioBlock.Name)

            Dim anchorPoint As devDept.Geometry.Point3D = New Point3D 'Blockanfangspunkt -> Translation um Anfangspunkt auf 0,0 zu verschieben
            ' anchorPoint is handed to GetBlockSizeMeters, and its X and Y then shift every
            ' entity. A point lying at the anchor ends at 0,0, while Z is left unchanged.
            Dim blockSize As Size3D = blockbuilder.GetBlockSizeMeters(model, visioBlock, anchorPoint, True)

            Dim ent As Entity
            For Each ent In visioBlock.Entities
                ent.Translate(-anchorPoint.X, -anchorPoint.Y, 0)
                ' Every entity is switched to take its colour from the block reference, so an
                ' insert's colour controls the whole block.
                If ent.ColorMethod <> colorMethodType.byBlock Then
                    ent.ColorMethod = colorMethodType.byBlock
                End If
            Next

            Dim linearPaths = visioBlock.Entities.OfType(Of LinearPath)
            ' Candidate frame: the first LinearPath whose layer does not start with the safety
            ' layer prefix, compared without regard to case. Paths on the safety layer are never
            ' removed here.
            Dim firstEntity As LinearPath = linearPaths.Where(Function(fe)
                                                                  Return Not fe.LayerName.ToLower.StartsWith("valvato_vistable_safety".ToLower)
                                                              End Function).FirstOrDefault

            ' The frame is only removed when this path is also the block's very first entity and
            ' the block holds other entities. A block made of just one path therefore keeps it.
            If firstEntity IsNot Nothing AndAlso firstEntity Is visioBlock.Entities.First AndAlso
                visioBlock.Entities.Count <> 1 Then
                ' A closed path with 5 vertices whose bounding box matches the block size within
                ' 0.001 in both X and Y counts as the outline. For example, a block of 0.5 by 0.3
                ' with a box of 0.5 by 0.3004 differs by 0.0004 and loses the path.
                If firstEntity.Vertices.Count = 5 AndAlso firstEntity.IsClosed Then
                    ' The box is recomputed after the translation above, so BoxSize reflects the
                    ' entity's current geometry.
                    firstEntity.UpdateBoundingBox(New TraversalParams(blocks))
                    If Math.Abs(firstEntity.BoxSize.X - blockSize.X) < 0.001 AndAlso Math.Abs(firstEntity.BoxSize.Y - blockSize.Y) < 0.001 Then
                        visioBlock.Entities.Remove(firstEntity)
                    End If
                End If
            End If
        Next
    End Sub

    Private Function GetBlockNameHelper(lo As KeyValuePair(Of Guid, PhysicalLayoutObject), dict As Dictionary(Of Guid, String)) As String
        Dim name As String = ""
        ' Several keys can share one path, so entries are grouped by path and a whole group is
        ' checked at once.
        For Each g In dict.GroupBy(Function(s) s.Value) 'GroupBy is due to duplicate entries
            ' Underscores in the path are turned into hyphens so they can match the hyphenated
            ' Guid.ToString form of the layout object's Guid.
            Dim go = g.Where(Function(go0) go0.Value IsNot Nothing AndAlso go0.Value.Replace("_"c, "-"c).Contains(
                                 lo.Value.Guid.ToString)).FirstOrDefault
            ' FirstOrDefault on a KeyValuePair yields a default pair with a Nothing value when no
            ' entry matches, which is what this test detects.
            If go.Value IsNot Nothing Then
                ' Returns the first key of the matching group, not necessarily the key of the
                ' entry that matched.
                Return g.First.Key.ToString
            End If
        Next

        ' Reached only when no path contains the Guid.
        Return name
    End Function

    ''' <summary>
    ''' Returns a block name by the specified layout object key
    ''' </summary>
    ''' <param name="lo">The layout object</param>
    ''' <param name="filePathsToExtract">The extracted paths on the file system</param>
    ''' <param name="filePathsExisting">The existing paths on the file system</param>
    ''' <returns></returns>
    Private Function GetBlockName(lo As KeyValuePair(Of Guid, PhysicalLayoutObject),
                                  filePathsToExtract As Dictionary(Of Guid, String),
                                  filePathsExisting As Dictionary(Of Guid, String),
                                  foldersContainingLegacyPrimitives As Dictionary(Of String, List(Of Guid))) As String
        Dim name As String = ""
        Dim skey As KeyValuePair(Of Guid, PhysicalLayoutObject) = lo

        ' Special case - both blocks, new and extisting ones are needed
        If _dictShapes.ContainsKey(skey.Key) Then
            ' When the shape map points to a different Guid, skey is rebuilt with that Guid and
            ' the same layout object.
            If _dictShapes(skey.Key).Item1 <> skey.Key Then
                skey = New KeyValuePair(Of Guid, PhysicalLayoutObject)(_dictShapes(skey.Key).Item1, skey.Value)
            End If
        End If

        ' Lookup order: existing files win over files to extract, and both win over legacy
        ' folders. In both map branches the dictionary key is lo.Key, while the helper matches on
        ' lo.Value.Guid.
        If filePathsExisting.ContainsKey(lo.Key) Then
            name = GetBlockNameHelper(lo, filePathsExisting)
        Else
            If filePathsToExtract.ContainsKey(lo.Key) Then
                name = GetBlockNameHelper(lo, filePathsToExtract)
            Else
                ' PDF / RLDB
                For Each e As List(Of Guid) In foldersContainingLegacyPrimitives.Values
                    For Each g As Guid In e
                        If g = lo.Key Then
                            name = e.First.ToString
                            Return NormalizeBlockName(name)
                        End If
                    Next
                Next
            End If
        End If
        ' An empty name stays empty after normalization, so callers receive "" when nothing
        ' matched.
        Dim result = NormalizeBlockName(name)
        Log($"Block name for {lo.Value.Guid.ToString} => {result}")
        Return result
    End Function


    Private Function CompareEntities(entList1 As IList(Of Entity), entList2 As IList(Of Entity)) As Boolean
        ' check if block entities are equal
        Dim entFoundList2(entList2.Count - 1) As Boolean

        ' Greedy matching: each entity of entList1 takes the first unused entity of the same type
        ' that compares equal. An empty entList1 returns True. Unmatched entities left over in
        ' entList2 do not change the result.
        For i As Integer = 0 To entList1.Count - 1
            Dim entVp1 As Entity = entList1(i)

            Dim entFound As Boolean = False
            ' loop through entList2
            For j As Integer = 0 To entList2.Count - 1
                Dim entVp2 As Entity = entList2(j)
                ' check if entity was used already
                If entFoundList2(j) = True Then Continue For
                ' a) check type of entity
                If Not entVp1.GetType() = entVp2.GetType() Then Continue For

                ' b) check attributes of entity
                If CompareIfEqual(entVp1, entVp2) = True Then
                    entFoundList2(j) = True
                    entFound = True
                    Exit For
                End If
            Next
            ' One entity without a partner ends the comparison at once.
            If entFound = False Then Return False
        Next
        Return True
    End Function

    Private Function CompareIfEqual(entVp1 As Entity, entVp2 As Entity) As Boolean
        Dim attributesEqual As Boolean = AreEqualAttributes(entVp1, entVp2)
        Dim geometryEqual As Boolean = AreEqual(entVp1, entVp2)
        ' Both checks are evaluated, and the result is True only when the attributes and the
        ' geometry both match.
        If attributesEqual = True Then
            Return geometryEqual
        Else
            Return False
        End If
    End Function

    Private Function AreEqualAttributes(ent1 As Entity, ent2 As Entity) As Boolean
        ' Check Entity Attributes
        If ent1.LayerName = ent2.LayerName AndAlso
                ent1.GroupIndex = ent2.GroupIndex AndAlso
                ent1.ColorMethod = ent2.ColorMethod AndAlso
                ent1.Color = ent2.Color AndAlso
                ent1.LineWeightMethod = ent2.LineWeightMethod AndAlso
                ent1.LineWeight = ent2.LineWeight AndAlso
                ent1.LineTypeMethod = ent2.LineTypeMethod AndAlso
                ent1.LineTypeName = ent2.LineTypeName AndAlso
                ent1.LineTypeScale = ent2.LineTypeScale AndAlso
                ent1.MaterialName = ent2.MaterialName Then
            Return True
        Else
            Return False
        End If
    End Function

    Private Function AreEqual(ent1 As Entity, ent2 As Entity) As Boolean
        ' Check Geometry
        ' CompositeCurve
        If TypeOf ent1 Is CompositeCurve Then
            Dim compVp1 As CompositeCurve = CType(ent1, CompositeCurve)
            Dim compVp2 As CompositeCurve = CType(ent2, CompositeCurve)

            ' a) Check Geometry Count
            If compVp1.CurveList.Count <> compVp2.CurveList.Count Then Return False

            ' b) Check Geometry values of sub eo
            Dim subEofound As Integer = 0
            ' Counts the sub-curves of the first curve that find some equal sub-curve of the same
            ' type in the second. For example, with 3 curves each and 3 found, the result is True.
            For Each compEntVp1 As Entity In compVp1.CurveList
                For Each compEntVp2 As Entity In compVp2.CurveList
                    If compEntVp1.GetType = compEntVp2.GetType AndAlso CompareIfEqual(compEntVp1, compEntVp2) = True Then
                        subEofound = subEofound + 1
                        Exit For
                    End If
                Next
            Next
            If compVp1.CurveList.Count = subEofound Then ' Check if vp1 subEO equals vp2 subEO
                Return True
            Else
                Return False
            End If

        ElseIf TypeOf ent1 Is LinearPath Then
            ' LinearPath
            Dim compVp1 As LinearPath = CType(ent1, LinearPath)
            Dim compVp2 As LinearPath = CType(ent2, LinearPath)
            ' a) Check Geometry Count
            If compVp1.Vertices.Length <> compVp2.Vertices.Length Then Return False

            ' b) Check Geometry values of vertices
            For vertCount As Integer = 0 To compVp1.Vertices.Length - 1
                If Not compVp1.Vertices(vertCount) = compVp2.Vertices(vertCount) Then
                    Return False
                End If
            Next
        ElseIf TypeOf ent1 Is PlanarEntity Then
            ' PlanarEntity
            Dim compVp1 As PlanarEntity = CType(ent1, PlanarEntity)
            Dim compVp2 As PlanarEntity = CType(ent2, PlanarEntity)

            ' Check Geometry base plane
            If Not compVp1.Plane.AxisZ = compVp2.Plane.AxisZ Then Return False
            If Not compVp1.Plane.AxisX = compVp2.Plane.AxisX Then Return False

            If TypeOf ent1 Is Arc Then
                ' Arc
                Dim compVp1Arc As Arc = CType(ent1, Arc)
                Dim compVp2Arc As Arc = CType(ent2, Arc)

                ' Arc-Circle attributes
                If Not compVp1Arc.Center = compVp2Arc.Center Then Return False
                If Not compVp1Arc.Radius = compVp2Arc.Radius Then Return False

                ' Arc attributes
                If Not compVp1Arc.Domain.Min = compVp2Arc.Domain.Min Then Return False
                If Not compVp1Arc.Domain.Max = compVp2Arc.Domain.Max Then Return False
            ElseIf TypeOf ent1 Is Circle Then 'Wenn Kreis
                ' Circle
                Dim compVp1Circle As Circle = CType(ent1, Circle)
                Dim compVp2Circle As Circle = CType(ent2, Circle)

                ' Check Geometry Circle
                If Not compVp1Circle.Center = compVp2Circle.Center Then Return False
                If Not compVp1Circle.Radius = compVp2Circle.Radius Then Return False
            ElseIf TypeOf ent1 Is EllipticalArc Then 'Wenn Ellipsenbogen
                ' EllipticalArc
                Dim compVp1EArc As EllipticalArc = CType(ent1, EllipticalArc)
                Dim compVp2EArc As EllipticalArc = CType(ent2, EllipticalArc)

                ' Check Geometry Ellipse
                If Not compVp1EArc.Center = compVp2EArc.Center Then Return False
                If Not compVp1EArc.RadiusX = compVp2EArc.RadiusX Then Return False
                If Not compVp1EArc.RadiusY = compVp2EArc.RadiusY Then Return False

                'Check geometry Arc
                If Not compVp1EArc.Domain.Low = compVp2EArc.Domain.Low Then Return False
                If Not compVp1EArc.Domain.High = compVp2EArc.Domain.High Then Return False
            ElseIf TypeOf ent1 Is Ellipse Then 'wenn Ellipse
                ' Ellipse
                Dim compVp1Ellipse As Ellipse = CType(ent1, Ellipse)
                Dim compVp2Ellipse As Ellipse = CType(ent2, Ellipse)

                ' Check Geometry Ellipse
                If Not compVp1Ellipse.Center = compVp2Ellipse.Center Then Return False
                If Not compVp1Ellipse.RadiusX = compVp2Ellipse.RadiusX Then Return False
                If Not compVp1Ellipse.RadiusY = compVp2Ellipse.RadiusY Then Return False
            ElseIf TypeOf ent1 Is Eyeshot.Entities.Text Then

                ' Dimensions fall under the Text branch, so they are tested before Attribute and
                ' plain Text and take the more specific checks.
                If TypeOf ent1 Is Dimension Then
                    ' Dimension
                    Dim dim1 As Dimension = CType(ent1, Dimension)
                    Dim dim2 As Dimension = CType(ent2, Dimension)

                    'Check Dimension base geo
                    If Not dim1.InsertionPoint = dim2.InsertionPoint Then Return False
                    If Not dim1.DimLinePosition = dim2.DimLinePosition Then Return False


                    If TypeOf ent1 Is Eyeshot.Entities.AngularDim Then ' Angular Dimension
                        ' AngularDimension
                        Dim dim1Angular As AngularDim = CType(ent1, AngularDim)
                        Dim dim2Angular As AngularDim = CType(ent2, AngularDim)

                        ' Check Dimension base geo
                        If Not dim1Angular.ExtLine1 = dim2Angular.ExtLine1 Then Return False
                        If Not dim1Angular.ExtLine2 = dim2Angular.ExtLine2 Then Return False
                        If Not dim1Angular.StartAngle = dim2Angular.StartAngle Then Return False
                        If Not dim1Angular.EndAngle = dim2Angular.EndAngle Then Return False
                        If Not dim1Angular.Radius = dim2Angular.Radius Then Return False

                        'Check Linear Dimension base geo
                    ElseIf TypeOf ent1 Is LinearDim Then
                        Dim dim1Linear As LinearDim = CType(ent1, LinearDim)
                        Dim dim2Linear As LinearDim = CType(ent2, LinearDim)

                        ' Check Dimension base geo
                        If Not dim1Linear.ExtLine1 = dim2Linear.ExtLine1 Then Return False
                        If Not dim1Linear.ExtLine2 = dim2Linear.ExtLine2 Then Return False
                    ElseIf TypeOf ent1 Is DiametricDim Then
                        Dim dim1Diametric As DiametricDim = CType(ent1, Eyeshot.Entities.DiametricDim)
                        Dim dim2Diametric As DiametricDim = CType(ent2, Eyeshot.Entities.DiametricDim)

                        ' Check Dimension base geo
                        If Not dim1Diametric.Distance = dim2Diametric.Distance Then Return False
                        If Not dim1Diametric.Radius = dim2Diametric.Radius Then Return False
                        If Not dim1Diametric.CenterMarkSize = dim2Diametric.CenterMarkSize Then Return False

                    ElseIf TypeOf ent1 Is RadialDim Then
                        Dim dim1Radial As RadialDim = CType(ent1, RadialDim)
                        Dim dim2Radial As RadialDim = CType(ent2, RadialDim)
                        ' Check Dimension base geo
                        If Not dim1Radial.Radius = dim2Radial.Radius Then Return False
                        If Not dim1Radial.CenterMarkSize = dim2Radial.CenterMarkSize Then Return False
                    ElseIf TypeOf ent1 Is OrdinateDim Then
                        Dim dim1Ordinate As OrdinateDim = CType(ent1, OrdinateDim)
                        Dim dim2Ordinate As OrdinateDim = CType(ent2, OrdinateDim)
                        ' Check Dimension base geo
                        If Not dim1Ordinate.DefiningPoint = dim2Ordinate.DefiningPoint Then Return False
                        If Not dim1Ordinate.Origin = dim2Ordinate.Origin Then Return False
                        If Not dim1Ordinate.LeaderEndPoint = dim2Ordinate.LeaderEndPoint Then Return False
                    Else
                        ' An unsupported dimension kind makes the whole comparison fail, so a
                        ' block containing one never equals another block.
                        Log("Type " & ent1.GetType.ToString & " not implemented for entity comparison.")
                        Return False
                    End If
                ElseIf TypeOf ent1 Is Eyeshot.Entities.Attribute Then
                    Dim txt1 As Eyeshot.Entities.Attribute = CType(ent1, Eyeshot.Entities.Attribute)
                    Dim txt2 As Eyeshot.Entities.Attribute = CType(ent2, Eyeshot.Entities.Attribute)
                    ' Check Text
                    If txt1.Value <> txt2.Value Then Return False
                    If Not txt1.InsertionPoint = txt2.InsertionPoint Then Return False

                Else
                    Dim txt1 As Eyeshot.Entities.Text = CType(ent1, Eyeshot.Entities.Text)
                    Dim txt2 As Eyeshot.Entities.Text = CType(ent2, Eyeshot.Entities.Text)
                    ' Check Text
                    If Not txt1.InsertionPoint = txt2.InsertionPoint Then Return False
                    If txt1.TextString <> txt2.TextString Then Return False
                    If txt1.StyleName <> txt2.StyleName Then Return False
                    If txt1.WidthFactor <> txt2.WidthFactor Then Return False
                    If txt1.Height <> txt2.Height Then Return False
                End If
            Else
                ' Planar entities outside the listed kinds are treated as different.
                Log("Type " & ent1.GetType.ToString & " not implemented for entity comparison.")
                Return False
            End If
        ElseIf TypeOf ent1 Is Eyeshot.Entities.Line Then
            ' Line
            Dim compVp1Line As Eyeshot.Entities.Line = CType(ent1, Eyeshot.Entities.Line)
            Dim compVp2Line As Eyeshot.Entities.Line = CType(ent2, Eyeshot.Entities.Line)

            ' Check Geometry Line
            If Not compVp1Line.StartPoint = compVp2Line.StartPoint Then Return False
            If Not compVp1Line.EndPoint = compVp2Line.EndPoint Then Return False

        ElseIf TypeOf ent1 Is Eyeshot.Entities.Point Then
            ' Point
            Dim compVp1CPoint As Eyeshot.Entities.Point = CType(ent1, Eyeshot.Entities.Point)
            Dim compVp2CPoint As Eyeshot.Entities.Point = CType(ent2, Eyeshot.Entities.Point)

            ' Check Geometry Point
            If Not compVp1CPoint.Position = compVp2CPoint.Position Then Return False
        ElseIf TypeOf ent1 Is Curve Then
            ' Curve
            Dim compVp1Curve As Curve = CType(ent1, Curve)
            Dim compVp2Curve As Curve = CType(ent2, Curve)

            ' Check Geometry Curve length
            If compVp1Curve.ControlPoints.Length <> compVp2Curve.ControlPoints.Length OrElse _
                    compVp1Curve.KnotVector.Length <> compVp2Curve.KnotVector.Length OrElse _
                    compVp1Curve.Degree <> compVp2Curve.Degree Then
                Return False
            End If

            ' Check Geometry Curve control points
            For ctrlPtCoutner As Integer = 0 To compVp1Curve.ControlPoints.Length - 1
                If compVp1Curve.ControlPoints(ctrlPtCoutner) <> compVp2Curve.ControlPoints(ctrlPtCoutner) Then
                    Return False
                End If
            Next

            ' Check Geometry Curve knots
            For knotCounter As Integer = 0 To compVp1Curve.KnotVector.Length - 1
                If compVp1Curve.KnotVector(knotCounter) <> compVp2Curve.KnotVector(knotCounter) Then
                    Return False
                End If
            Next
        Else
            ' Any other entity type is logged and counts as unequal.
            Log("Type " & ent1.GetType.ToString & " not implemented for entity comparison.")
            Return False
        End If
        ' Reached only when every check of the chosen branch passed.
        Return True
    End Function

    Private Function BlockEntitiesAreEqual(bl1 As Block, bl2 As Block) As Boolean

        ' The comparison is directional: every entity of bl1 needs a distinct partner in bl2.
        Return CompareEntities(bl1.Entities, bl2.Entities)

    End Function

    ''' <summary>
    ''' Draws all dimensionings to the VpLayout
    ''' </summary>
    ''' <param name="vpl">The VpLayout to draw to</param>
    ''' <param name="dimensionings">A collection of dimensionings to draw</param>
    Private Sub DrawDimensionings(vpl As Eyeshot.Model, dimensionings As Dictionary(Of Guid, LinearDim))
        For Each dimensioning As KeyValuePair(Of Guid, LinearDim) In dimensionings

            ' DXF XData: group code 1001 carries the application name VTT_GUID and group code 1000
            ' carries the dimensioning's key as a string, so each dimension keeps its Guid after
            ' export.
            Dim xData As New List(Of KeyValuePair(Of Short, Object))

            xData.Add(New KeyValuePair(Of Short, Object)(1001, VTT_GUID))
            xData.Add(New KeyValuePair(Of Short, Object)(1000, dimensioning.Key.ToString))
            ' A new AutodeskMiscProperties object replaces whatever the dimension held, so earlier
            ' XData on it is discarded.
            dimensioning.Value.AutodeskProperties = New Eyeshot.Entities.AutodeskMiscProperties
            dimensioning.Value.AutodeskProperties.XData = xData

            ' The layer check ignores case and runs on every pass, so the layer is added at most
            ' once.
            If Not vpl.Layers.Any(Function(l) l.Name.ToLowerInvariant = MeasurementLayerName3x.ToLowerInvariant) Then
                ' Add layer if necessary
                vpl.Layers.Add(MeasurementLayerName3x)
            End If

            vpl.Entities.Add(dimensioning.Value)

        Next
    End Sub


End Class
