Imports System.Drawing
Imports devDept.Eyeshot
Imports devDept.Eyeshot.Entities
Imports devDept.Geometry

Namespace Utils
    ''' <summary>
    '''     Utility class with common things, useful for all models
    ''' </summary>
    Public NotInheritable Class LineUtils

        ''' <summary>
        '''     removes overlapping lines from regular packages being too close to the bounding box mostly on Plan view
        ''' </summary>
        ''' <param name="linesScaledToMillimeters">        lines to be reduced in world coordinates</param>
        ''' <param name="minimumLengthTresholdMillimeters">threshold in millimeters, lines shorter will be removed</param>
        ''' <param name="minimumDistanceToBBoxMillimeters">distance in millimeters from bounding box within which short lines are kept</param>
        ''' <returns>reduced lines in world coordinates</returns>
        Public Shared Function ReduceLines(linesScaledToMillimeters As EntityList, Optional minimumLengthTresholdMillimeters As Integer = 5, Optional ByVal minimumDistanceToBBoxMillimeters As Integer = 1) As EntityList
            Dim lengthUtilitySw = New Stopwatch
            lengthUtilitySw.Start()
            ' Nothing for an Integer is zero, so both counters start at zero.
            Dim removedTooShort As Integer = Nothing
            Dim newList As New EntityList
            Dim hashDict As New Dictionary(Of Tuple(Of String, String), Boolean)
            Dim removedDuplicate As Integer = Nothing
            Dim numberOfLinesBeforeReducing = linesScaledToMillimeters.Count
            Dim longestLine As Single = 0
            If linesScaledToMillimeters.Count > 0 Then
                ' Every entity must be a Line; any other entity type makes DirectCast throw here
                ' or in the loop.
                longestLine = linesScaledToMillimeters.Max(Function(l) DirectCast(l, Line).Length())
            End If
            ' With an empty input the box keeps these extreme values, but the loop then does
            ' nothing and an empty list is returned.
            Dim minX As Single = Single.MaxValue, maxX As Single = Single.MinValue, minY As Single = Single.MaxValue, maxY As Single = Single.MinValue
            If linesScaledToMillimeters.Count > 0 Then
                minX = linesScaledToMillimeters.Min(Function(l) Math.Min(DirectCast(l, Line).StartPoint.X, DirectCast(l, Line).EndPoint.X))
                maxX = linesScaledToMillimeters.Max(Function(l) Math.Max(DirectCast(l, Line).StartPoint.X, DirectCast(l, Line).EndPoint.X))
                minY = linesScaledToMillimeters.Min(Function(l) Math.Min(DirectCast(l, Line).StartPoint.Y, DirectCast(l, Line).EndPoint.Y))
                maxY = linesScaledToMillimeters.Max(Function(l) Math.Max(DirectCast(l, Line).StartPoint.Y, DirectCast(l, Line).EndPoint.Y))
            End If
            ' The box spans every input line, including those dropped later, so short lines at the
            ' outer edge of the whole drawing survive the length filter.
            Dim bbox = Tuple.Create(New PointF(minX, minY), New PointF(maxX, maxY))
            For Each l As Entity In linesScaledToMillimeters

                Dim touchingBbox = IsTouchingBBox(New Segment2D(DirectCast(l, Line).StartPoint.X, DirectCast(l, Line).StartPoint.Y, DirectCast(l, Line).EndPoint.X, DirectCast(l, Line).EndPoint.Y), bbox, minimumDistanceToBBoxMillimeters)
                ' The test is inclusive, so with the default threshold a line of exactly 5 mm is
                ' kept.
                If DirectCast(l, Line).Length() >= minimumLengthTresholdMillimeters OrElse touchingBbox Then
                    'add all lines and omit duplicates
                    Dim hashKey = LineHash(DirectCast(l, Line))
                    Dim reversedHashKey = LineHash(DirectCast(l, Line), True)
                    ' Both orientations are stored, so a line B-A is dropped when A-B was already
                    ' kept, and the first occurrence in input order wins. Keys match only on
                    ' identical point strings, so nearly equal coordinates are not merged.
                    If (Not hashDict.ContainsKey(hashKey)) AndAlso
                       (Not hashDict.ContainsKey(reversedHashKey)) Then
                        newList.Add(l)
                        Try
                            hashDict.Add(hashKey, True)
                        Catch ex As Exception
                        End Try
                        ' When start and end print the same, both keys are equal and this second
                        ' Add throws; the catch keeps such a zero-length line in the result
                        ' anyway.
                        Try
                            hashDict.Add(reversedHashKey, True)
                        Catch ex As Exception
                        End Try
                    Else
                        removedDuplicate += 1
                    End If
                Else
                    removedTooShort += 1
                End If
            Next
            lengthUtilitySw.Stop()
            ' On empty input this divides zero by zero in Double, which puts NaN in the message
            ' rather than throwing.
            Debug.WriteLine("Remove all Lines smaller than : " & minimumLengthTresholdMillimeters & "mm" & vbCrLf & newList.Count & " resulting lines" & vbCrLf & Math.Round(CDbl(removedTooShort + removedDuplicate) / numberOfLinesBeforeReducing * 100, 0) & " percent removed" & vbCrLf & "longest line meters " & Math.Round(longestLine / 1000, 2) & "took time " & lengthUtilitySw.ElapsedMilliseconds & " ms")
            Return newList
        End Function

        ''' <summary>
        '''     Removes lines shorter than the minimum length and duplicate lines in top view to reduce memory usage
        ''' </summary>
        ''' <param name="linesScaledToMillimeters">World coordinates scaled to millimeters</param>
        ''' <param name="minimumLengthTresholdMillimeters">threshold in millimeters, lines shorter will be removed</param>
        ''' <param name="minimumDistanceToBBoxMillimeters">distance in millimeters from bounding box within which short lines are kept</param>
        Public Shared Function ReduceLines(linesScaledToMillimeters As List(Of Segment2D), Optional minimumLengthTresholdMillimeters As Integer = 5, Optional ByVal minimumDistanceToBBoxMillimeters As Integer = 1) As EntityList
            Dim lengthUtilitySw = New Stopwatch
            lengthUtilitySw.Start()
            Dim removedTooShort As Integer = Nothing
            Dim newList As New EntityList
            Dim hashDict As New Dictionary(Of Tuple(Of String, String), Boolean)
            Dim removedDuplicate As Integer = Nothing
            Dim numberOfLinesBeforeReducing = linesScaledToMillimeters.Count
            Dim longestLine As Single = 0
            If linesScaledToMillimeters.Count > 0 Then
                longestLine = linesScaledToMillimeters.Max(Function(l) l.Length)
            End If
            Dim minX As Single = Single.MaxValue, maxX As Single = Single.MinValue, minY As Single = Single.MaxValue, maxY As Single = Single.MinValue
            If linesScaledToMillimeters.Count > 0 Then
                minX = linesScaledToMillimeters.Min(Function(l) Math.Min(l.P0.X, l.P1.X))
                maxX = linesScaledToMillimeters.Max(Function(l) Math.Max(l.P0.X, l.P1.X))
                minY = linesScaledToMillimeters.Min(Function(l) Math.Min(l.P0.Y, l.P1.Y))
                maxY = linesScaledToMillimeters.Max(Function(l) Math.Max(l.P0.Y, l.P1.Y))
            End If
            Dim bbox = Tuple.Create(New PointF(minX, minY), New PointF(maxX, maxY))
            For Each l In linesScaledToMillimeters
                ' Same inclusive edge test as the entity overload, with the box again taken from
                ' all input segments.
                Dim touchingBbox = IsTouchingBBox(l, bbox, minimumDistanceToBBoxMillimeters)
                If l.Length >= minimumLengthTresholdMillimeters OrElse touchingBbox Then
                    ' Segments become Lines at Z = 0 before hashing, so the output always lies
                    ' flat in the XY plane.
                    Dim lineEntity As Line = New Line(New Point3D(l.P0.X, l.P0.Y, 0), New Point3D(l.P1.X, l.P1.Y, 0))
                    'add all lines and omit duplicates
                    Dim hashKey = LineHash(lineEntity)
                    Dim reversedHashKey = LineHash(lineEntity, True)
                    If (Not hashDict.ContainsKey(hashKey)) AndAlso
                       (Not hashDict.ContainsKey(reversedHashKey)) Then
                        newList.Add(lineEntity)
                        Try
                            hashDict.Add(hashKey, True)
                        Catch ex As Exception
                        End Try
                        Try
                            hashDict.Add(reversedHashKey, True)
                        Catch ex As Exception
                        End Try
                    Else
                        removedDuplicate += 1
                    End If
                Else
                    removedTooShort += 1
                End If
            Next
            lengthUtilitySw.Stop()
            Debug.WriteLine("time " & lengthUtilitySw.ElapsedMilliseconds & " ms" & vbCrLf & newList.Count & " lines" & vbCrLf & Math.Round(CDbl(removedTooShort + removedDuplicate) / numberOfLinesBeforeReducing * 100, 0) & " percent removed" & vbCrLf & "longest line meters " & Math.Round(longestLine / 1000, 2))
            Return newList
        End Function

        ''' <summary>
        '''     Create hash from line
        ''' </summary>
        ''' <param name="l"></param>
        ''' <param name="reverse">create reversed hash from end to start point</param>
        ''' <returns></returns>
        Private Shared Function LineHash(ByVal l As Line, Optional ByVal reverse As Boolean = False) As Tuple(Of String, String)
            If reverse = False Then
                Return Tuple.Create(l.StartPoint.ToString(), l.EndPoint.ToString())
            Else
                Return (Tuple.Create(l.EndPoint.ToString(), l.StartPoint.ToString()))
            End If
        End Function

        ''' <summary>
        '''     Checks if line intersects with bounding box
        ''' </summary>
        ''' <param name="line">To be checked, in bottom left coordinates and millimeters</param>
        ''' <param name="bBox">In bottom left coordinates and millimeters</param>
        ''' <param name="minimumDistanceMillimetersToBBox"></param>
        ''' <returns></returns>
        Private Shared Function IsTouchingBBox(line As Segment2D, bBox As Tuple(Of PointF, PointF), minimumDistanceMillimetersToBBox As Integer) As Boolean
            ' Each endpoint coordinate is compared only with the box edges on its own axis, so an
            ' endpoint with X within the distance of minX counts whatever its Y. Example: box X
            ' 0..1000, distance 1, endpoint X 0.6 makes a 2 mm line count as touching.
            If Math.Abs(line.P0.X - bBox.Item1.X) <= minimumDistanceMillimetersToBBox Then
                Return True
            ElseIf Math.Abs(line.P0.X - bBox.Item2.X) <= minimumDistanceMillimetersToBBox Then
                Return True
            ElseIf Math.Abs(line.P1.X - bBox.Item1.X) <= minimumDistanceMillimetersToBBox Then
                Return True
            ElseIf Math.Abs(line.P1.X - bBox.Item2.X) <= minimumDistanceMillimetersToBBox Then
                Return True
            ElseIf Math.Abs(line.P0.Y - bBox.Item1.Y) <= minimumDistanceMillimetersToBBox Then
                Return True
            ElseIf Math.Abs(line.P0.Y - bBox.Item2.Y) <= minimumDistanceMillimetersToBBox Then
                Return True
            ElseIf Math.Abs(line.P1.Y - bBox.Item1.Y) <= minimumDistanceMillimetersToBBox Then
                Return True
            ElseIf Math.Abs(line.P1.Y - bBox.Item2.Y) <= minimumDistanceMillimetersToBBox Then
                Return True
            Else
                Return False
            End If
        End Function

        ''' <summary>
        ''' Check if bounding box with all lines is equal.
        ''' Used for Silhouette checking
        ''' </summary>
        ''' <param name="lines">in world coordinates</param>
        ''' <param name="min"></param>
        ''' <param name="max"></param>
        ''' <param name="scale"></param>
        ''' <param name="deviation"></param>
        ''' <returns></returns>
        Public Shared Function CheckBoundingBox2D3D(lines As List(Of Segment2D), min As Point3D, max As Point3D, scale As Double, Optional deviation As Double = 0.001) As Boolean
            Dim allPoints As New List(Of Point3D)()
            For Each s As Segment2D In lines
                allPoints.Add(New Point3D(s.P0.X, s.P0.Y))
                allPoints.Add(New Point3D(s.P1.X, s.P1.Y))
            Next
            Dim minFromLines As New Point3D()
            Dim maxFromLines As New Point3D()

            Utility.BoundingBox(allPoints, minFromLines, maxFromLines)

            ' Line coordinates are divided by scale to bring them into the units of min and max.
            ' Example: scale 100 turns a line corner at (500, 300) into (5, 3).
            minFromLines = minFromLines / scale
            maxFromLines = maxFromLines / scale

            ' Z is cleared on both corners because the lines carry no depth, so only X and Y
            ' decide the match.
            Dim minLayer = CType(min.Clone(), Point3D)
            minLayer.Z = 0
            Dim maxLayer = CType(max.Clone(), Point3D)
            maxLayer.Z = 0

            ' Both corners must lie within deviation, measured as straight distance, for the boxes
            ' to count as equal.
            If minFromLines.DistanceTo(minLayer) < deviation AndAlso maxFromLines.DistanceTo(maxLayer) < deviation Then
                Return True
            End If
            Return False
        End Function

        ''' <summary>
        ''' Gets all lines from HiddenLinesView silhouettes, wires, edges
        ''' duplications not handled
        ''' </summary>
        ''' <param name="hlv">HidenLinesView calculated, silhouettes, wires and edges extracted</param>
        ''' <returns></returns>
        Public Shared Function GetAllLines(hlv As HiddenLinesView) As EntityList
            Dim allLines = New EntityList()
            Dim layerName As String
            ' Lists are appended in the order silhouettes, edges, wires, and overlapping segments
            ' from different lists are all kept.
            If hlv.GetSilhouettes() IsNot Nothing Then
                For Each s In hlv.GetSilhouettes()
                    ' Each segment must be a HiddenLinesView.Segment; the layer of its source
                    ' entity is carried onto the new Line.
                    layerName = DirectCast(s, HiddenLinesView.Segment).Entity.LayerName
                    allLines.Add(New Line(s), layerName)
                Next
            End If
            If hlv.GetEdges() IsNot Nothing Then
                For Each e As Segment2D In hlv.GetEdges()
                    layerName = DirectCast(e, HiddenLinesView.Segment).Entity.LayerName
                    allLines.Add(New Line(e), layerName)
                Next
            End If
            If hlv.GetWires() IsNot Nothing Then
                For Each w As Segment2D In hlv.GetWires()
                    layerName = DirectCast(w, HiddenLinesView.Segment).Entity.LayerName
                    allLines.Add(New Line(w), layerName)
                Next
            End If
            Return allLines
        End Function

        ''' <summary>
        ''' This method gets all silhouettes.
        ''' Edges are added only if these expand the silhouette bounding box.
        ''' Wires are added only if these expand the bounding box of the lines collected so far.
        ''' </summary>
        ''' <param name="hlv"></param>
        ''' <returns>returns only required lines</returns>
        Public Shared Function GetRequiredLines(hlv As HiddenLinesView) As EntityList
            Dim requiredLines = New EntityList()
            Dim edges = New EntityList()
            Dim wires = New EntityList()

            Dim layerName As String
            If hlv.GetSilhouettes() IsNot Nothing Then
                For Each s In hlv.GetSilhouettes()
                    layerName = DirectCast(s, HiddenLinesView.Segment).Entity.LayerName
                    requiredLines.Add(New Line(s), layerName)
                Next
            End If
            ' Edges are judged against the silhouettes alone, before any edge is added.
            Dim silhouettesBBox = GetBoundingBox(requiredLines)

            If hlv.GetEdges() IsNot Nothing Then
                For Each e As Segment2D In hlv.GetEdges()
                    layerName = DirectCast(e, HiddenLinesView.Segment).Entity.LayerName
                    edges.Add(New Line(e), layerName)
                Next
            End If
            If edges.Count > 0 Then
                Dim edgesBBox = GetBoundingBox(edges)
                ' Edges are taken all or nothing: one edge beyond the silhouette box on any side
                ' brings in every edge.
                If (BBoxExpanded(silhouettesBBox, edgesBBox)) Then
                    requiredLines.AddRange(edges)
                End If
            End If

            If hlv.GetWires() IsNot Nothing Then
                For Each w As Segment2D In hlv.GetWires()
                    layerName = DirectCast(w, HiddenLinesView.Segment).Entity.LayerName
                    wires.Add(New Line(w), layerName)
                Next
            End If
            If wires.Count > 0 Then
                ' The box is recomputed here so wires are judged against silhouettes plus any
                ' edges added above.
                Dim requiredBBox = GetBoundingBox(requiredLines)
                Dim wiresBBox = GetBoundingBox(wires)
                If (BBoxExpanded(requiredBBox, wiresBBox)) Then
                    requiredLines.AddRange(wires)
                End If
            End If
            Return requiredLines
        End Function

        ''' <summary>
        ''' For calculating bounding box from lines
        ''' </summary>
        ''' <param name="lines">Lines in world coordinates</param>
        ''' <returns></returns>
        Private Shared Function GetBoundingBox(lines As EntityList) As Tuple(Of Point3D, Point3D)
            Dim allPoints = New List(Of Point3D)()
            ' Every entity must be a Line; the loop cast throws on any other type.
            For Each currentLine As Line In lines
                allPoints.Add(currentLine.StartPoint)
                allPoints.Add(currentLine.EndPoint)
            Next
            Dim min As New Point3D()
            Dim max As New Point3D()
            Utility.BoundingBox(allPoints, min, max)
            Return Tuple.Create(min, max)
        End Function

        ''' <summary>
        ''' Checks if bounding boxes changed
        ''' </summary>
        ''' <param name="bb1">larger bounding box</param>
        ''' <param name="bb2">smaller bounding box to be checked if contained</param>
        ''' <returns>true - bbox changed, false - bbox remained equal</returns>
        Private Shared Function BBoxChanged(bb1 As Tuple(Of Point3D, Point3D), bb2 As Tuple(Of Point3D, Point3D)) As Boolean
            Dim minBB1 = bb1.Item1
            Dim maxBB1 = bb1.Item2
            Dim minBB2 = bb2.Item1
            Dim maxBB2 = bb2.Item2
            If minBB1.X <> minBB2.X Then
                Return True
            End If
            If minBB1.Y <> minBB2.Y Then
                Return True
            End If
            If maxBB1.X <> maxBB2.X Then
                Return True
            End If
            If maxBB1.Y <> maxBB2.Y Then
                Return True
            End If
            Return False
        End Function

        ''' <summary>
        ''' Checks if bounding boxes expanded
        ''' </summary>
        ''' <param name="bb1">larger bounding box</param>
        ''' <param name="bb2">smaller bounding box to be checked if contained</param>
        ''' <returns>true - bbox expanded, false - bbox contained</returns>
        Private Shared Function BBoxExpanded(bb1 As Tuple(Of Point3D, Point3D), bb2 As Tuple(Of Point3D, Point3D)) As Boolean
            Dim minBB1 = bb1.Item1
            Dim maxBB1 = bb1.Item2
            Dim minBB2 = bb2.Item1
            Dim maxBB2 = bb2.Item2
            ' Only X and Y are compared, and only strictly, so Z is ignored and bb2 touching an
            ' edge of bb1 is no expansion. Example: bb1 (0,0)-(10,10) and bb2 (-1,2)-(5,5) give
            ' True because -1 is below 0.
            If minBB1.X > minBB2.X Then
                Return True
            End If
            If minBB1.Y > minBB2.Y Then
                Return True
            End If
            If maxBB1.X < maxBB2.X Then
                Return True
            End If
            If maxBB1.Y < maxBB2.Y Then
                Return True
            End If
            Return False
        End Function
    End Class
End Namespace
