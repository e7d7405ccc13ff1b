' Computes how much floor area each area type takes in a drawing. Calculate drives the sequence:
' ClassifyByType groups the input shapes by area type ID, CombineShapesByType merges each group
' into one geometry, every other merged shape is optionally clipped to the Freiflaeche shape, and
' SectorizeAndCalculate then adds areas into a summary. SectorizeAndCalculate walks the bounding
' rectangle sector by sector and splits sectors recursively. In each sector,
' DetermineTypeOfSectorGeometries picks a case from the number of clipped pieces and whether
' Freiflaeche or Unbestimmt pieces are among them, and that case decides how overlapping area is
' shared out. Progress goes out over 0 to 100 through a Shared event, and the sector width limit
' is Shared state that Calculate sets before the recursion starts.
Imports Valvato.Vistable.FloorSpaceFootprint.Calculation.Utilities

Public Class Calculation

    ''' <summary>
    ''' Default lower limit on sector width; a sector whose width is at or below the active limit is
    ''' not split again.
    ''' </summary>
    Public Const MinSectorSize = 500

    ''' <summary>
    ''' Raised with a percentage; Calculate maps grouping to 0–10, merging to 11–20 and
    ''' sectorization to 21–100. The event is Shared, so every handler hears every running
    ''' calculation.
    ''' </summary>
    Public Shared Event ProgressChanged(progress As Integer)

    ''' <summary>
    ''' Active width limit read by SectorizeAndCalculate. Calculate resets it to MinSectorSize on
    ''' each run and may lower it to 10 for small drawings, so it must be set before the recursion
    ''' begins.
    ''' </summary>
    Private Shared Property ActualMinSectorSize As Double = MinSectorSize

    ''' <summary>
    ''' Runs the whole pipeline and returns a summary whose AreaFootPrints entries hold the area
    ''' accumulated for each area type ID. The input list is only read here.
    ''' </summary>
    Public Shared Function Calculate(ByRef shapes As List(Of myGeometry)) As FloorSpaceFootprintSummary
        ' Grouping reports progress from 0 to 10 and merging from 11 to 20; the sector pass later
        ' continues from 21.
        Dim dictOfShapes As Dictionary(Of String, List(Of myGeometry)) = ClassifyByType(shapes, 0, 10)
        Dim combinedShapes As List(Of myGeometry) = CombineShapesByType(dictOfShapes, 11, 20)

        'Okay, here we have all parts of the drawing included in one list.

        ActualMinSectorSize = MinSectorSize

        ' If several merged shapes pass IsFreiflaeche, the loop keeps the last one it reaches.
        Dim shapeFreiflaeche As myGeometry = Nothing
        Dim combinedShapesRemainingNotFreiflaeche As New List(Of myGeometry)
        Dim combinedShapesNew As New List(Of myGeometry)

        For Each shape As myGeometry In combinedShapes
            If IsFreiflaeche(shape.AreaType.ID) Then
                shapeFreiflaeche = shape
            Else
                combinedShapesRemainingNotFreiflaeche.Add(shape)
            End If
        Next

        ' When a Freiflaeche shape exists, each other merged shape is cut down to its overlap with
        ' it, so area outside that shape is not counted later. Without a Freiflaeche shape, the
        ' merged shapes are used unclipped.
        If shapeFreiflaeche IsNot Nothing Then

            For Each shape As myGeometry In combinedShapesRemainingNotFreiflaeche
                Dim overlap As New myGeometry
                overlap.AreaType = shape.AreaType
                overlap.Geometry = IntersectGeomtries(shape.Geometry, shapeFreiflaeche.Geometry)
                If overlap.Geometry IsNot Nothing Then
                    combinedShapesNew.Add(overlap)
                End If
            Next

            ' The Freiflaeche shape is appended after the clipped pieces, and the new list
            ' replaces combinedShapes for the rest of the run.
            combinedShapesNew.Add(shapeFreiflaeche)
            combinedShapes = combinedShapesNew
        End If

        ' The bounding rectangle of the final shape list becomes the first region handed to the
        ' recursion.
        Dim boundingRect As System.Windows.Rect = BoundingBox(combinedShapes)

        ' The summary starts with one entry per area type present, so later code can index
        ' AreaFootPrints directly by ID.
        Dim summary As FloorSpaceFootprintSummary = CreateEmptySummary(CreateAreaTypes(combinedShapes))
        ' If the diagonal stays 0, for example when the calculation throws, the default limit of
        ' MinSectorSize remains.
        Dim diagonale As Double = 0
        Try
            diagonale = (Math.Sqrt(Math.Pow(boundingRect.Height, 2) + Math.Pow(boundingRect.Width, 2)))
        Catch ex As Exception

        End Try
        ' Example: a 6000 by 8000 rectangle has a diagonal of 10000, so splitting goes down to
        ' width 10; a 9000 by 12000 rectangle has a diagonal of 15000 and stops at width 500.
        If diagonale > 0 AndAlso diagonale <= 10000 Then
            ActualMinSectorSize = 10
        End If

        ' The recursion starts at iteration 0 and fills the progress range from 21 to 100.
        SectorizeAndCalculate(boundingRect, combinedShapes, 0, summary, 21, 100)

        Return summary
    End Function

    ''' <summary>
    ''' Returns the region shared by both geometries as a path geometry, with no transform applied.
    ''' </summary>
    Public Shared Function IntersectGeomtries(geom1 As System.Windows.Media.Geometry, geom2 As System.Windows.Media.Geometry) As System.Windows.Media.Geometry
        Return System.Windows.Media.Geometry.Combine(geom1, geom2, System.Windows.Media.GeometryCombineMode.Intersect, Nothing)
    End Function

    ''' <summary>
    ''' Folds the list into one PathGeometry by repeated Union. The first step unites element 0 with
    ''' itself, so the running result is a PathGeometry from the start. The list must hold at least
    ''' one geometry, which CombineShapesByType checks before calling.
    ''' </summary>
    Public Shared Function CombineComplexGeometry(geometries As List(Of System.Windows.Media.Geometry)) As System.Windows.Media.Geometry
        Dim pathGeometry As System.Windows.Media.PathGeometry = System.Windows.Media.Geometry.Combine(geometries(0), geometries(0), System.Windows.Media.GeometryCombineMode.Union, Nothing)
        For index As Integer = 1 To geometries.Count - 1
            pathGeometry = System.Windows.Media.Geometry.Combine(pathGeometry, geometries(index), System.Windows.Media.GeometryCombineMode.Union, Nothing)
        Next
        Return pathGeometry
    End Function

    ''' <summary>
    ''' Gathers the raw geometries of all shapes and leaves the rectangle computation to
    ''' RectFromBoundingBoxes.
    ''' </summary>
    Public Shared Function BoundingBox(shapes As List(Of myGeometry)) As System.Windows.Rect
        Dim geometries As New List(Of System.Windows.Media.Geometry)
        For Each myshape As myGeometry In shapes
            geometries.Add(myshape.Geometry)
        Next
        Return RectFromBoundingBoxes(geometries)
    End Function

    ''' <summary>
    ''' Produces one merged shape per dictionary entry: the union of the entry's geometries, tagged
    ''' with the area type of its first shape. Entries with empty lists add nothing. Progress is
    ''' raised after each entry only when the range is ordered and lies within 0–100, and exceptions
    ''' thrown by handlers are swallowed so reporting cannot stop the merge.
    ''' </summary>
    Public Shared Function CombineShapesByType(ByRef shapes As Dictionary(Of String, List(Of myGeometry)), Optional progressFrom As Integer = 0, Optional progressTo As Integer = 0) As List(Of myGeometry)
        Dim combinedShapes As New List(Of myGeometry)
        Dim index As Integer = 0
        For Each shapeType As KeyValuePair(Of String, List(Of myGeometry)) In shapes
            index += 1
            Dim geometries As New List(Of System.Windows.Media.Geometry)
            For Each shape As myGeometry In shapeType.Value
                geometries.Add(shape.Geometry)
            Next
            Dim combinedShape As myGeometry = Nothing
            If geometries.Count > 0 Then
                combinedShape = New myGeometry
                combinedShape.Geometry = CombineComplexGeometry(geometries)
                combinedShape.AreaType = shapeType.Value(0).AreaType
            End If

            If combinedShape IsNot Nothing Then combinedShapes.Add(combinedShape)

            If progressTo > progressFrom AndAlso progressFrom >= 0 AndAlso progressTo <= 100 Then
                Try
                    ' Example: with a range of 11 to 20 and three entries, the second entry
                    ' reports 11 + Round(9 * 2 / 3) = 17.
                    RaiseEvent ProgressChanged(progressFrom + Math.Round(CDbl((progressTo - progressFrom) * index) / shapes.Values.Count, 0))
                Catch ex As Exception

                End Try
            End If
        Next
        Return combinedShapes
    End Function

    ''' <summary>
    ''' Groups shapes into lists keyed by AreaType.ID and keeps input order inside each list; a key
    ''' is created the first time its ID appears. Progress follows the same range rules as in
    ''' CombineShapesByType.
    ''' </summary>
    Public Shared Function ClassifyByType(shapes As List(Of myGeometry), Optional progressFrom As Integer = 0, Optional progressTo As Integer = 100) As Dictionary(Of String, List(Of myGeometry))
        Dim shapesByType As New Dictionary(Of String, List(Of myGeometry))
        Dim index As Integer = 0
        For Each shape As myGeometry In shapes
            index += 1
            If Not shapesByType.Keys.Contains(shape.AreaType.ID) Then
                shapesByType.Add(shape.AreaType.ID, New List(Of myGeometry))
            End If
            shapesByType(shape.AreaType.ID).Add(shape)
            If progressTo > progressFrom AndAlso progressFrom >= 0 AndAlso progressTo <= 100 Then
                Try
                    ' Example: a range of 0 to 10 with four shapes reports 0 + Round(10 * 2 / 4) =
                    ' 5 after the second shape.
                    RaiseEvent ProgressChanged(progressFrom + Math.Round(CDbl((progressTo - progressFrom) * index) / CDbl(shapes.Count), 0))
                Catch ex As Exception

                End Try
            End If
        Next
        Return shapesByType
    End Function

    ''' <summary>
    ''' Splits boundingBox into the sectors that QuadraticSectors returns. For each sector, it clips
    ''' every merged shape to the sector and adds area to summary according to the case found. A
    ''' sector that no case settles is handed to a recursive call with the same shapes and summary,
    ''' so all levels add into one summary.
    ''' </summary>
    Private Shared Sub SectorizeAndCalculate(boundingBox As System.Windows.Rect, combinedShapes As List(Of myGeometry), iteration As Integer, ByRef summary As FloorSpaceFootprintSummary, Optional progressFrom As Integer = 0, Optional progressTo As Integer = 0)

        iteration += 1
        Dim sectors As List(Of mySector) = QuadraticSectors(boundingBox)

        ' counter is the sector's 1-based position and sets the progress quarters used below.
        Dim counter As Short = 0
        For Each sector As mySector In sectors
            counter += 1
            Dim sectorGeometry As New System.Windows.Media.RectangleGeometry(sector.Rect)
            Dim intersectionList As New List(Of myGeometry)
            For Each combinedShape As myGeometry In combinedShapes
                ' Each merged shape is clipped to the sector rectangle. Pieces with empty bounds
                ' are dropped, so only shapes that really reach into this sector count toward the
                ' case.
                Dim intersection As System.Windows.Media.PathGeometry = System.Windows.Media.Geometry.Combine(combinedShape.Geometry, sectorGeometry, System.Windows.Media.GeometryCombineMode.Intersect, Nothing)
                If intersection IsNot Nothing AndAlso intersection.Bounds <> System.Windows.Rect.Empty Then
                    Dim myIntersection As New myGeometry
                    myIntersection.Geometry = intersection
                    myIntersection.AreaType = combinedShape.AreaType
                    intersectionList.Add(myIntersection)
                End If
            Next

            ' The case depends only on the number of clipped pieces and on whether Freiflaeche or
            ' Unbestimmt pieces are among them.
            Dim typeOfCase As DistinctionOfCaseType = DetermineTypeOfSectorGeometries(intersectionList)

            Dim combinedShapeFreiflaeche As myGeometry = Nothing
            Dim combinedShapeUnbestimmt As myGeometry = Nothing

            Dim ContainsFreiflaeche As Boolean = False
            Dim ContainsUnbestimmt As Boolean = False
            ' The flags begin False for each sector because ContainsSpecialAreas only ever sets
            ' them to True. The two shape variables receive the matching pieces used by the cases
            ' below.
            ContainsSpecialAreas(ContainsFreiflaeche, ContainsUnbestimmt, combinedShapeFreiflaeche, combinedShapeUnbestimmt, intersectionList)

            'decide what to do
            Select Case typeOfCase

                ' A lone piece owns its whole clipped area. GetArea flattens curves with an
                ' absolute tolerance of 0.001, as in every area call here.
                Case DistinctionOfCaseType._1OneGeometry

                    Dim singleShape As myGeometry = intersectionList(0)
                    summary.AreaFootPrints(singleShape.AreaType.ID).Size += singleShape.Geometry.GetArea(0.001, System.Windows.Media.ToleranceType.Absolute)

                ' Unbestimmt keeps its full area and Freiflaeche gets only the part outside it, so
                ' the overlap is counted once.
                Case DistinctionOfCaseType._2TwoGeometries_0_UnbestimmtAndFreiflaeche

                    Dim intersection As New System.Windows.Media.PathGeometry
                    Try
                        intersection = System.Windows.Media.Geometry.Combine(combinedShapeFreiflaeche.Geometry, combinedShapeUnbestimmt.Geometry, System.Windows.Media.GeometryCombineMode.Exclude, Nothing)
                    Catch ex As Exception
                    End Try


                    summary.AreaFootPrints(combinedShapeFreiflaeche.AreaType.ID).Size += intersection.GetArea(0.001, System.Windows.Media.ToleranceType.Absolute)
                    summary.AreaFootPrints(combinedShapeUnbestimmt.AreaType.ID).Size += combinedShapeUnbestimmt.Geometry.GetArea(0.001, System.Windows.Media.ToleranceType.Absolute)

                ' The loop takes the last piece that is not Unbestimmt and falls back to the first
                ' piece. That piece keeps its full area, and Unbestimmt gets only the part outside
                ' it.
                Case DistinctionOfCaseType._2TwoGeometries_1_UnbestimmtAndNotFreiflaeche

                    Dim containClassificationAreas As myGeometry = Nothing
                    For Each myshape As myGeometry In intersectionList
                        If Not IsUnbestimmt(myshape.AreaType.ID) Then
                            containClassificationAreas = myshape
                        End If
                    Next
                    If containClassificationAreas Is Nothing Then containClassificationAreas = intersectionList(0)

                    Dim intersection As New System.Windows.Media.PathGeometry
                    Try
                        intersection = System.Windows.Media.Geometry.Combine(combinedShapeUnbestimmt.Geometry, containClassificationAreas.Geometry, System.Windows.Media.GeometryCombineMode.Exclude, Nothing)
                    Catch ex As Exception
                    End Try

                    summary.AreaFootPrints(combinedShapeUnbestimmt.AreaType.ID).Size += intersection.GetArea(0.001, System.Windows.Media.ToleranceType.Absolute)
                    summary.AreaFootPrints(containClassificationAreas.AreaType.ID).Size += containClassificationAreas.Geometry.GetArea(0.001, System.Windows.Media.ToleranceType.Absolute)

                ' The same rule as the Unbestimmt pair: the other piece keeps its full area, and
                ' Freiflaeche gets only the part outside it.
                Case DistinctionOfCaseType._2TwoGeometries_2_FreiflaecheAndNotUnbestimmt

                    Dim containClassificationAreas As myGeometry = Nothing
                    For Each myshape As myGeometry In intersectionList
                        If Not IsFreiflaeche(myshape.AreaType.ID) Then
                            containClassificationAreas = myshape
                        End If
                    Next
                    If containClassificationAreas Is Nothing Then containClassificationAreas = intersectionList(0)

                    Dim intersection As New System.Windows.Media.PathGeometry
                    Try
                        intersection = System.Windows.Media.Geometry.Combine(combinedShapeFreiflaeche.Geometry, containClassificationAreas.Geometry, System.Windows.Media.GeometryCombineMode.Exclude, Nothing)
                    Catch ex As Exception
                    End Try

                    summary.AreaFootPrints(combinedShapeFreiflaeche.AreaType.ID).Size += intersection.GetArea(0.001, System.Windows.Media.ToleranceType.Absolute)
                    summary.AreaFootPrints(containClassificationAreas.AreaType.ID).Size += containClassificationAreas.Geometry.GetArea(0.001, System.Windows.Media.ToleranceType.Absolute)

                ' Two ordinary types split their overlap equally. Example: pieces of area 6 and 4
                ' that overlap by 2 receive 4 + 1 = 5 and 2 + 1 = 3, which totals the union area
                ' of 8.
                Case DistinctionOfCaseType._2TwoGeometries_3_TwoOther

                    Dim myGeometry1 As myGeometry = intersectionList(0)
                    Dim myGeometry2 As myGeometry = intersectionList(1)

                    Dim intersection As New System.Windows.Media.PathGeometry
                    Dim intersection1 As New System.Windows.Media.PathGeometry
                    Dim intersection2 As New System.Windows.Media.PathGeometry
                    Try
                        intersection = System.Windows.Media.Geometry.Combine(myGeometry1.Geometry, myGeometry2.Geometry, System.Windows.Media.GeometryCombineMode.Intersect, Nothing)
                        intersection1 = System.Windows.Media.Geometry.Combine(myGeometry1.Geometry, myGeometry2.Geometry, System.Windows.Media.GeometryCombineMode.Exclude, Nothing)
                        intersection2 = System.Windows.Media.Geometry.Combine(myGeometry2.Geometry, myGeometry1.Geometry, System.Windows.Media.GeometryCombineMode.Exclude, Nothing)
                    Catch ex As Exception
                    End Try

                    summary.AreaFootPrints(myGeometry1.AreaType.ID).Size += intersection1.GetArea(0.001, System.Windows.Media.ToleranceType.Absolute) + 0.5 * intersection.GetArea(0.001, System.Windows.Media.ToleranceType.Absolute)
                    summary.AreaFootPrints(myGeometry2.AreaType.ID).Size += intersection2.GetArea(0.001, System.Windows.Media.ToleranceType.Absolute) + 0.5 * intersection.GetArea(0.001, System.Windows.Media.ToleranceType.Absolute)

                ' The order of precedence is third area, then Unbestimmt, then Freiflaeche. The
                ' third area gets its full area, Unbestimmt the part outside it, and Freiflaeche
                ' the part outside both.
                Case DistinctionOfCaseType._3ThreeGeometriesContainingFreiflaeche_0_AndUnbestimmt
                    Dim containThirdArea As myGeometry = Nothing
                    For Each myShape As myGeometry In intersectionList
                        If Not IsFreiflaeche(myShape.AreaType.ID) AndAlso Not IsUnbestimmt(myShape.AreaType.ID) Then
                            containThirdArea = myShape
                        End If
                    Next

                    Dim intersection3 As System.Windows.Media.PathGeometry = System.Windows.Media.Geometry.Combine(combinedShapeUnbestimmt.Geometry, containThirdArea.Geometry, System.Windows.Media.GeometryCombineMode.Exclude, Nothing)
                    summary.AreaFootPrints(combinedShapeUnbestimmt.AreaType.ID).Size += intersection3.GetArea(0.001, System.Windows.Media.ToleranceType.Absolute)
                    summary.AreaFootPrints(containThirdArea.AreaType.ID).Size += containThirdArea.Geometry.GetArea(0.001, System.Windows.Media.ToleranceType.Absolute)

                    Dim unionContainingAreas As System.Windows.Media.PathGeometry = System.Windows.Media.Geometry.Combine(combinedShapeUnbestimmt.Geometry, containThirdArea.Geometry, System.Windows.Media.GeometryCombineMode.Union, Nothing)
                    intersection3 = System.Windows.Media.Geometry.Combine(combinedShapeFreiflaeche.Geometry, unionContainingAreas, System.Windows.Media.GeometryCombineMode.Exclude, Nothing)
                    summary.AreaFootPrints(combinedShapeFreiflaeche.AreaType.ID).Size += intersection3.GetArea(0.001, System.Windows.Media.ToleranceType.Absolute)

                ' The two non-Freiflaeche pieces share their overlap half and half, as in the
                ' two-piece case. Freiflaeche receives only what lies outside their union.
                Case DistinctionOfCaseType._3ThreeGeometriesContainingFreiflaeche_1_AndNotUnbestimmt

                    Dim classificationArea1 As myGeometry = Nothing
                    Dim classificationArea2 As myGeometry = Nothing
                    For Each myShape As myGeometry In intersectionList
                        If Not IsFreiflaeche(myShape.AreaType.ID) Then
                            If classificationArea1 Is Nothing Then
                                classificationArea1 = myShape
                            Else
                                classificationArea2 = myShape
                            End If
                        End If
                    Next

                    Dim intersection As System.Windows.Media.PathGeometry = System.Windows.Media.Geometry.Combine(classificationArea1.Geometry, classificationArea2.Geometry, System.Windows.Media.GeometryCombineMode.Intersect, Nothing)
                    Dim intersection2 As System.Windows.Media.PathGeometry = System.Windows.Media.Geometry.Combine(classificationArea1.Geometry, classificationArea2.Geometry, System.Windows.Media.GeometryCombineMode.Exclude, Nothing)
                    summary.AreaFootPrints(classificationArea1.AreaType.ID).Size += intersection2.GetArea(0.001, System.Windows.Media.ToleranceType.Absolute) + 0.5 * intersection.GetArea(0.001, System.Windows.Media.ToleranceType.Absolute)
                    intersection2 = System.Windows.Media.Geometry.Combine(classificationArea2.Geometry, classificationArea1.Geometry, System.Windows.Media.GeometryCombineMode.Exclude, Nothing)
                    summary.AreaFootPrints(classificationArea2.AreaType.ID).Size += intersection2.GetArea(0.001, System.Windows.Media.ToleranceType.Absolute) + 0.5 * intersection.GetArea(0.001, System.Windows.Media.ToleranceType.Absolute)

                    Dim classificationAreasUnion As System.Windows.Media.PathGeometry = System.Windows.Media.Geometry.Combine(classificationArea1.Geometry, classificationArea2.Geometry, System.Windows.Media.GeometryCombineMode.Union, Nothing)
                    intersection2 = System.Windows.Media.Geometry.Combine(combinedShapeFreiflaeche.Geometry, classificationAreasUnion, System.Windows.Media.GeometryCombineMode.Exclude, Nothing)
                    summary.AreaFootPrints(combinedShapeFreiflaeche.AreaType.ID).Size += intersection2.GetArea(0.001, System.Windows.Media.ToleranceType.Absolute)

                ' Freiflaeche gets what lies outside the other three pieces, and Unbestimmt gets
                ' what lies outside the two ordinary pieces. Those two ordinary pieces share their
                ' overlap half and half.
                Case DistinctionOfCaseType._4FourGeometriesContainingFreiflaecheAndUnbestimmt
                    Dim classificationArea1 As myGeometry = Nothing
                    Dim classificationArea2 As myGeometry = Nothing
                    For Each myShape As myGeometry In intersectionList
                        If Not IsFreiflaeche(myShape.AreaType.ID) AndAlso Not IsUnbestimmt(myShape.AreaType.ID) Then
                            If classificationArea1 Is Nothing Then
                                classificationArea1 = myShape
                            Else
                                classificationArea2 = myShape
                            End If
                        End If
                    Next

                    Dim intersection As System.Windows.Media.PathGeometry = System.Windows.Media.Geometry.Combine(classificationArea1.Geometry, classificationArea2.Geometry, System.Windows.Media.GeometryCombineMode.Union, Nothing)
                    intersection = System.Windows.Media.Geometry.Combine(intersection, combinedShapeUnbestimmt.Geometry, System.Windows.Media.GeometryCombineMode.Union, Nothing)
                    Dim intersection2 As System.Windows.Media.PathGeometry = System.Windows.Media.Geometry.Combine(combinedShapeFreiflaeche.Geometry, intersection, System.Windows.Media.GeometryCombineMode.Exclude, Nothing)
                    summary.AreaFootPrints(combinedShapeFreiflaeche.AreaType.ID).Size += intersection2.GetArea(0.001, System.Windows.Media.ToleranceType.Absolute)

                    intersection = System.Windows.Media.Geometry.Combine(classificationArea1.Geometry, classificationArea2.Geometry, System.Windows.Media.GeometryCombineMode.Union, Nothing)
                    intersection2 = System.Windows.Media.Geometry.Combine(combinedShapeUnbestimmt.Geometry, intersection, System.Windows.Media.GeometryCombineMode.Exclude, Nothing)
                    summary.AreaFootPrints(combinedShapeUnbestimmt.AreaType.ID).Size += intersection2.GetArea(0.001, System.Windows.Media.ToleranceType.Absolute)

                    Dim classificationAreasOverlap As System.Windows.Media.PathGeometry = System.Windows.Media.Geometry.Combine(classificationArea1.Geometry, classificationArea2.Geometry, System.Windows.Media.GeometryCombineMode.Intersect, Nothing)
                    intersection2 = System.Windows.Media.Geometry.Combine(classificationArea1.Geometry, classificationArea2.Geometry, System.Windows.Media.GeometryCombineMode.Exclude, Nothing)
                    summary.AreaFootPrints(classificationArea1.AreaType.ID).Size += intersection2.GetArea(0.001, System.Windows.Media.ToleranceType.Absolute) + 0.5 * classificationAreasOverlap.GetArea(0.001, System.Windows.Media.ToleranceType.Absolute)
                    intersection2 = System.Windows.Media.Geometry.Combine(classificationArea2.Geometry, classificationArea1.Geometry, System.Windows.Media.GeometryCombineMode.Exclude, Nothing)
                    summary.AreaFootPrints(classificationArea2.AreaType.ID).Size += intersection2.GetArea(0.001, System.Windows.Media.ToleranceType.Absolute) + 0.5 * classificationAreasOverlap.GetArea(0.001, System.Windows.Media.ToleranceType.Absolute)

                ' This case covers five or more pieces, and three or four pieces that lack the
                ' special types the other cases need.
                Case DistinctionOfCaseType._5NoSpecialGeometries
                    ' When every ordinary piece nearly fills the sector, the pieces lie on top of
                    ' each other. Each one gets its area divided by the piece count less one per
                    ' special type present, so the sector is not counted several times over.
                    If AllShapesOccupySector(intersectionList, sector.Rect) Then

                        ' Example: Freiflaeche, Unbestimmt and three ordinary pieces of area 100
                        ' each give each ordinary type 100 / (5 - 2), about 33.3.
                        If ContainsFreiflaeche AndAlso ContainsUnbestimmt Then
                            For Each intersectinoArea As myGeometry In intersectionList
                                If Not IsFreiflaeche(intersectinoArea.AreaType.ID) AndAlso Not IsUnbestimmt(intersectinoArea.AreaType.ID) Then
                                    summary.AreaFootPrints(intersectinoArea.AreaType.ID).Size += intersectinoArea.Geometry.GetArea(0.001, System.Windows.Media.ToleranceType.Absolute) / (intersectionList.Count - 2)
                                End If
                            Next
                        ElseIf ContainsFreiflaeche AndAlso Not ContainsUnbestimmt Then
                            For Each intersectinoArea As myGeometry In intersectionList
                                If Not IsFreiflaeche(intersectinoArea.AreaType.ID) AndAlso Not IsUnbestimmt(intersectinoArea.AreaType.ID) Then
                                    summary.AreaFootPrints(intersectinoArea.AreaType.ID).Size += intersectinoArea.Geometry.GetArea(0.001, System.Windows.Media.ToleranceType.Absolute) / (intersectionList.Count - 1)
                                End If
                            Next
                        ElseIf ContainsUnbestimmt AndAlso Not ContainsFreiflaeche Then
                            For Each intersectinoArea As myGeometry In intersectionList
                                If Not IsFreiflaeche(intersectinoArea.AreaType.ID) AndAlso Not IsUnbestimmt(intersectinoArea.AreaType.ID) Then
                                    summary.AreaFootPrints(intersectinoArea.AreaType.ID).Size += intersectinoArea.Geometry.GetArea(0.001, System.Windows.Media.ToleranceType.Absolute) / (intersectionList.Count - 1)
                                End If
                            Next
                        ElseIf Not ContainsUnbestimmt AndAlso Not ContainsFreiflaeche Then
                            For Each intersectinoArea As myGeometry In intersectionList
                                If Not IsFreiflaeche(intersectinoArea.AreaType.ID) AndAlso Not IsUnbestimmt(intersectinoArea.AreaType.ID) Then
                                    summary.AreaFootPrints(intersectinoArea.AreaType.ID).Size +=
                                    intersectinoArea.Geometry.GetArea(0.001, System.Windows.Media.ToleranceType.Absolute) / (intersectionList.Count)
                                End If
                            Next
                        End If

                    Else
                        ' Otherwise the sector is split again while it is wider than the active
                        ' limit.
                        If sector.Rect.Width > ActualMinSectorSize Then

                            Dim sectorBounds As System.Windows.Rect = sectorGeometry.Bounds
                            ' Each sub-sector gets its own quarter of the parent range. Example:
                            ' for a range of 21 to 100, the second sector gets 21 + Round(79 * 1 /
                            ' 4) = 41 up to 21 + Round(79 * 2 / 4) - 1 = 60.
                            If progressTo > progressFrom AndAlso progressFrom >= 0 AndAlso progressTo <= 100 Then
                                SectorizeAndCalculate(sectorBounds, combinedShapes, iteration, summary, progressFrom + Math.Round((progressTo - progressFrom) * (counter - 1) / 4), progressFrom + Math.Round((progressTo - progressFrom) * counter / 4) - 1)
                            Else
                                SectorizeAndCalculate(sectorBounds, combinedShapes, iteration, summary, progressFrom, progressTo)
                            End If

                        ElseIf sector.Rect.Width <= ActualMinSectorSize Then
                            Dim intersectListCount As Short = 0
                            ' intersectListCount takes a Freiflaeche piece out of the divisor, and
                            ' the Unbestimmt branch takes out one more.
                            If ContainsFreiflaeche Then
                                intersectListCount = 1
                            End If
                            If ContainsUnbestimmt Then
                                For Each intersectinoArea As myGeometry In intersectionList
                                    If Not IsFreiflaeche(intersectinoArea.AreaType.ID) AndAlso Not IsUnbestimmt(intersectinoArea.AreaType.ID) Then
                                        If (intersectionList.Count - 1 - intersectListCount) > 0 Then
                                            ' Example: a 10 by 10 sector holding Freiflaeche,
                                            ' Unbestimmt and two ordinary pieces divides 100 by 4
                                            ' - 1 - 1 = 2, so each ordinary type gets 50.
                                            summary.AreaFootPrints(intersectinoArea.AreaType.ID).Size += sector.Rect.Width * sector.Rect.Height / (intersectionList.Count - 1 - intersectListCount)
                                        Else
                                            ' A divisor of zero or less throws
                                            ' ArgumentOutOfRangeException out of the whole
                                            ' calculation instead of dividing.
                                            Throw New ArgumentOutOfRangeException("intersectionList", intersectionList, "(5.3.6.3.1) intersectionList contains not enough area types different from 'Unbestimmt' and 'Freiflaeche'")
                                        End If
                                    End If
                                Next
                            Else
                                For Each intersectinoArea As myGeometry In intersectionList
                                    If Not IsFreiflaeche(intersectinoArea.AreaType.ID) AndAlso Not IsUnbestimmt(intersectinoArea.AreaType.ID) Then
                                        If (intersectionList.Count - intersectListCount) > 0 Then
                                            summary.AreaFootPrints(intersectinoArea.AreaType.ID).Size += sector.Rect.Width * sector.Rect.Height / (intersectionList.Count - intersectListCount)
                                        Else
                                            Throw New ArgumentOutOfRangeException("intersectionList", intersectionList, "(5.3.6.3.2) intersectionList contains not enough area types different from 'Unbestimmt' and 'Freiflaeche'")
                                        End If
                                    End If
                                Next
                            End If
                        End If
                    End If

                ' With no clipped pieces, nothing is added and the sector is not split.
                Case DistinctionOfCaseType._0ZeroGeometries
            End Select

            ' Raised after each sector, whether or not it recursed. For a range of 21 to 100, the
            ' fourth sector reports 21 + Round(79 * 4 / 4) = 100.
            If progressTo > progressFrom AndAlso progressFrom >= 0 AndAlso progressTo <= 100 Then
                RaiseEvent ProgressChanged(progressFrom + Math.Round((progressTo - progressFrom) * counter / 4))
            End If
        Next
    End Sub

    ''' <summary>
    ''' Maps 0 and 1 pieces directly and sorts 2 pieces by which special types occur. Three pieces
    ''' get their own cases only when Freiflaeche is among them, and four only when both special
    ''' types are. Every other list becomes _5NoSpecialGeometries; for example, three ordinary
    ''' pieces fall through to it.
    ''' </summary>
    Private Shared Function DetermineTypeOfSectorGeometries(intersectionList As List(Of myGeometry)) As DistinctionOfCaseType
        If intersectionList Is Nothing OrElse intersectionList.Count = 0 Then
            Return DistinctionOfCaseType._0ZeroGeometries
        Else
            If intersectionList.Count = 1 Then
                Return DistinctionOfCaseType._1OneGeometry
            Else
                ' Identify if a Freiflaeche, or an unbestimmte are is included 

                Dim hasFreiflaeche As Boolean = False
                Dim hasUnbestimmt As Boolean = False
                For Each myshape As myGeometry In intersectionList
                    If IsFreiflaeche(myshape.AreaType.ID) Then
                        hasFreiflaeche = True
                    End If
                    If IsUnbestimmt(myshape.AreaType.ID) Then
                        hasUnbestimmt = True
                    End If
                Next

                If intersectionList.Count = 2 Then
                    If hasFreiflaeche And hasUnbestimmt Then
                        Return DistinctionOfCaseType._2TwoGeometries_0_UnbestimmtAndFreiflaeche
                    ElseIf hasUnbestimmt And Not hasFreiflaeche Then
                        Return DistinctionOfCaseType._2TwoGeometries_1_UnbestimmtAndNotFreiflaeche
                    ElseIf hasFreiflaeche And Not hasUnbestimmt Then
                        Return DistinctionOfCaseType._2TwoGeometries_2_FreiflaecheAndNotUnbestimmt
                    Else
                        ' Neither special type is among the two pieces.
                        Return DistinctionOfCaseType._2TwoGeometries_3_TwoOther
                    End If

                ElseIf intersectionList.Count = 3 Then
                    If hasFreiflaeche Then
                        If hasUnbestimmt Then
                            Return DistinctionOfCaseType._3ThreeGeometriesContainingFreiflaeche_0_AndUnbestimmt
                        Else
                            Return DistinctionOfCaseType._3ThreeGeometriesContainingFreiflaeche_1_AndNotUnbestimmt
                        End If
                    End If

                ElseIf intersectionList.Count = 4 Then
                    If hasUnbestimmt AndAlso hasFreiflaeche Then Return DistinctionOfCaseType._4FourGeometriesContainingFreiflaecheAndUnbestimmt
                End If

                Return DistinctionOfCaseType._5NoSpecialGeometries
            End If
        End If

    End Function

    ''' <summary>
    ''' Reports its findings through ByRef arguments. For a non-empty list, the shape references are
    ''' cleared first and end up holding the last matching piece. The flags are only ever set to
    ''' True. An empty or missing list leaves all four arguments unchanged.
    ''' </summary>
    Private Shared Sub ContainsSpecialAreas(ByRef ContainsFreiflaeche As Boolean, ByRef ContainsUnbestimmt As Boolean, ByRef combinedShapeFreiflaeche As myGeometry, ByRef combinedShapeUnbestimmt As myGeometry, intersectionList As List(Of myGeometry))
        If intersectionList IsNot Nothing AndAlso intersectionList.Count <> 0 Then
            combinedShapeFreiflaeche = Nothing
            combinedShapeUnbestimmt = Nothing

            For Each myshape As myGeometry In intersectionList
                If IsFreiflaeche(myshape.AreaType.ID) Then
                    ContainsFreiflaeche = True
                    combinedShapeFreiflaeche = myshape
                End If
                If IsUnbestimmt(myshape.AreaType.ID) Then
                    ContainsUnbestimmt = True
                    combinedShapeUnbestimmt = myshape
                End If
            Next

        End If

    End Sub

    ''' <summary>
    ''' Returns True when each ordinary piece covers at least 99% of the rectangle's area; special
    ''' pieces are skipped, so a list holding only special pieces also returns True. Example: in a
    ''' 100 by 100 sector, each ordinary piece must reach 9900.
    ''' </summary>
    Private Shared Function AllShapesOccupySector(intersectionList As List(Of myGeometry), boundingBox As System.Windows.Rect) As Boolean
        Dim area As Double = boundingBox.Width * boundingBox.Height
        For Each intersectionArea As myGeometry In intersectionList
            If Not IsFreiflaeche(intersectionArea.AreaType.ID) AndAlso Not IsUnbestimmt(intersectionArea.AreaType.ID) AndAlso intersectionArea.Geometry.GetArea(0.001, System.Windows.Media.ToleranceType.Absolute) < 0.99 * area Then
                Return False
            End If
        Next
        Return True
    End Function

    ''' <summary>
    ''' Builds the AreaTypes list from the IDs of the merged shapes. An Add that throws is ignored,
    ''' and the loop continues with the next shape.
    ''' </summary>
    Private Shared Function CreateAreaTypes(myCombinedShapes As List(Of myGeometry)) As AreaTypes
        Dim areaTypeList As New AreaTypes()
        For Each shape As myGeometry In myCombinedShapes
            Try
                areaTypeList.Add(shape.AreaType.ID)
            Catch ex As Exception

            End Try
        Next
        Return areaTypeList
    End Function

End Class
