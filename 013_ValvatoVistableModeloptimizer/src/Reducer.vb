''' <summary>
''' Reduces the scene's polygon count toward valueRequired percent of a starting count by giving
''' each layer its own target. ReducePolygons loads and sizes the layers once and keeps them in
''' _layers. Each round reads every layer's face count through At3d to get the scene total. It then
''' sets a target per layer from its relative size and face share, between At3d_StartReducePolygons
''' and At3d_StopReducePolygons, which carries the targets out. If the kept total is still too high,
''' the method calls itself with the same starting count. UpdateStatus reports three stages and Done
''' marks the end.
''' </summary>
Public Class Reducer
    Public Event UpdateStatus(ByVal message As String, ByVal progress As Double)
    Public Event Done()

    Private __layers As List(Of ILayer)    ' contains the original layers
    ''' <summary>
    ''' Refreshed on every call and passed to isTubular.
    ''' </summary>
    Private _bounds As XYZ

    Private Property _layers As List(Of ILayer)
        Get
            Return Me.__layers
        End Get
        Set
            Me.__layers = Value
        End Set
    End Property

    ''' <summary>
    ''' valueRequired is a percentage. A startPolygonCount of 0 is replaced by the sum of layer face
    ''' counts, and recursive calls pass that first value on, so the goal stays relative to the
    ''' starting model.
    ''' </summary>
    Public Sub ReducePolygons(valueRequired As Double, startPolygonCount As Long, ByRef at3dData As CAt3dData)

        Dim sucess As Integer
        Dim FaceCount As Integer
        Dim VertexCount As Integer
        Dim FaceAreaMax As Integer
        Dim FaceAreaMin As Integer
        Dim OriginalFaceCount As Integer
        Dim WantFaceCount As Integer
        Dim PolyCountReducedForValueRequiredPercent As Integer

        RaiseEvent UpdateStatus("reducing polygons [1/3]...", 0)

        ' Layers and their RelativeSize are computed only on the first call on this instance;
        ' later rounds reuse them unchanged.
        If _layers Is Nothing Then
            _layers = getLayers()

            For Each l As ILayer In _layers
                l.CalcSizeAndFaceCount()
                l.RelativeSize = SizeOfLayer(l, SceneBounds(at3dData))
            Next

        End If
        Me._bounds = SceneBounds(at3dData)

        If startPolygonCount = 0 Then
            For Each l As ILayer In _layers
                startPolygonCount = startPolygonCount + l.FaceCount
            Next
        End If

        sucess = At3dPrototypes.At3d_StartReducePolygons(1)

        RaiseEvent UpdateStatus("reducing polygons [2/3]...", 0)
        Dim i As Integer = 0
        For Each l As ILayer In _layers
            i = i + 1
            RaiseEvent UpdateStatus("reducing polygons [2/3]...", Math.Round(50 * (i) / _layers.Count))

            sucess = At3dPrototypes.At3d_GetReducePolygonsData(l.LayerName(0), FaceCount, VertexCount, FaceAreaMax, FaceAreaMin)
            ' OriginalFaceCount is the scene total at the start of this round, as read from At3d,
            ' not the stored FaceCount.
            OriginalFaceCount = OriginalFaceCount + FaceCount
        Next

        If OriginalFaceCount = 0 Then
            ' nothing to do
        Else
            RaiseEvent UpdateStatus("reducing polygons [3/3]...", 0)
            'wieviel Polygone werden noetig sein?
            Dim PercentOfLayerSize As Double
            Dim PercentOfFaceCount As Double
            Dim PercentOfPolyCount As Double
            Dim PercentOfBladece As Double
            Dim RelSize As Double


            i = 0
            For Each l As ILayer In _layers
                i = i + 1
                RaiseEvent UpdateStatus("reducing polygons [3/3]...", Math.Round(50 + 50 * (i) / _layers.Count))

                sucess = At3dPrototypes.At3d_GetReducePolygonsData(l.LayerName(0), FaceCount, VertexCount, FaceAreaMax, FaceAreaMin)

                PercentOfPolyCount = 1
                RelSize = l.RelativeSize
                ' A zero relative size becomes 0.001 so the division below stays finite.
                If RelSize = 0 Then RelSize = 0.001

                PercentOfFaceCount = 100 * (FaceCount / OriginalFaceCount)
                ' Take 1000 of 10000 faces, 20 layers and RelSize 50: this gives 10*20/50/100 =
                ' 0.04. That triples to 0.12 when valueRequired is 3, so the target below is
                ' 1000-120 = 880.
                PercentOfLayerSize = PercentOfFaceCount * _layers.Count / RelSize

                PercentOfLayerSize = PercentOfLayerSize / 100
                If valueRequired < 5 Then
                    'less reduction for small values, e.g showing mio. polygons
                    PercentOfLayerSize = PercentOfLayerSize * (6 - valueRequired)
                End If

                'other criteria for very common cases:
                If (isTubular(l, _bounds)) Then
                    'reduce more  
                    'if one pnt will be for each degree: FaceCount/(valueRequired/100*360/degree/_layerCount)
                    If ((FaceCount > OriginalFaceCount * valueRequired * 0.01 / _layers.Count) AndAlso
                        (FaceCount / OriginalFaceCount > 0.5 / _layers.Count)) Then
                        ' Tubular layers with an above-average weight get a fixed removal fraction
                        ' of (100 - valueRequired) * 0.008, which is 0.64 for 20.
                        PercentOfLayerSize = (100 - valueRequired) * 0.008 'noch ein bischen zulegen
                    End If
                ElseIf (isPlane(l)) Then
                    'reduce less
                    'if one pnt will be for each 2m: FaceCount/((valueRequired/100)*(l.MeshSize.X/20)*(l.MeshSize.Y/20)*100)
                    If ((FaceCount > OriginalFaceCount * valueRequired * 0.003 / _layers.Count)) Then
                        PercentOfPolyCount = FaceCount / OriginalFaceCount
                        PercentOfPolyCount = PercentOfPolyCount * 1 / _layers.Count
                    End If
                End If
                'now that's to much reduction:
                If PercentOfLayerSize > 0.9 Then PercentOfLayerSize = 0.9

                ' After the 0.9 cap, at least 10% of the faces remain at this step.
                WantFaceCount = Math.Round(FaceCount - FaceCount * PercentOfLayerSize, 0)
                ' Some large layers still have a size-weighted target above valueRequired percent.
                ' These have over 400 faces, an above-average share and RelSize below 100 -
                ' valueRequired. Their target is divided by 1.7 - valueRequired/100 (1.5 for 20),
                ' never above FaceCount.
                If (WantFaceCount * RelSize * 0.01) > (FaceCount * valueRequired * 0.01) AndAlso
                    (FaceCount > 400 And FaceCount > OriginalFaceCount / _layers.Count And RelSize < 100 - valueRequired) Then
                    WantFaceCount = WantFaceCount / (1.7 - valueRequired * 0.01)
                    If (WantFaceCount > FaceCount) Then WantFaceCount = FaceCount
                End If
                ' Layers that fail this weight test, have 60 faces or fewer, or have RelSize
                ' exactly 50 get no target and count in full toward the kept total.
                If FaceCount * RelSize * 100 > (0.1 + valueRequired * 0.01) * OriginalFaceCount Then
                    If FaceCount > RelSize And FaceCount > 60 Then
                        ' A layer larger than half the scene that holds over half the faces keeps
                        ' at least 90% of them.
                        If RelSize > 50 And FaceCount / OriginalFaceCount > 0.5 Then
                            If WantFaceCount / FaceCount < 0.9 Then
                                WantFaceCount = 0.9 * FaceCount
                            End If
                            sucess = At3dPrototypes.At3d_SetReducePolygonsNumber(l.LayerName(0), WantFaceCount)
                            PolyCountReducedForValueRequiredPercent = PolyCountReducedForValueRequiredPercent + WantFaceCount
                        ElseIf RelSize > 50 And FaceCount / OriginalFaceCount > 1 / _layers.Count Then
                            'smaller values
                            If RelSize * 0.01 < 0.85 Then
                                If (1 / _layers.Count / (FaceCount / OriginalFaceCount) < 0.95) Then
                                    WantFaceCount = FaceCount * 0.95
                                Else
                                    WantFaceCount = FaceCount * (1 / _layers.Count) / (FaceCount / OriginalFaceCount)
                                End If
                                If WantFaceCount / FaceCount < 0.98 Then
                                    WantFaceCount = FaceCount * 0.98
                                End If
                            Else
                                WantFaceCount = FaceCount
                            End If
                            'ok, do it
                            If (WantFaceCount > FaceCount) Then WantFaceCount = FaceCount
                            sucess = At3dPrototypes.At3d_SetReducePolygonsNumber(l.LayerName(0), WantFaceCount)
                            PolyCountReducedForValueRequiredPercent = PolyCountReducedForValueRequiredPercent + WantFaceCount
                        ElseIf RelSize < 50 Then
                            ' A target below valueRequired percent of the original count becomes
                            ' 75% of that amount, so 4000 original faces at 20 give 600. A floor
                            ' of 50, 200, 600 or 800 faces then applies by size band, capped at
                            ' FaceCount.
                            If WantFaceCount < l.PolygonCountOriginal * valueRequired * 0.01 AndAlso RelSize > 3 Then
                                WantFaceCount = l.PolygonCountOriginal * valueRequired * 0.01 * 0.75
                            End If
                            If RelSize < 5 Then
                                If WantFaceCount < 50 Then WantFaceCount = 50
                            ElseIf RelSize < 10 Then
                                If WantFaceCount < 200 Then WantFaceCount = 200
                            ElseIf RelSize < 20 Then
                                If WantFaceCount < 600 Then WantFaceCount = 600
                            Else
                                If WantFaceCount < 800 Then WantFaceCount = 800
                            End If
                            If (WantFaceCount > FaceCount) Then WantFaceCount = FaceCount
                            sucess = At3dPrototypes.At3d_SetReducePolygonsNumber(l.LayerName(0), WantFaceCount)
                            PolyCountReducedForValueRequiredPercent = PolyCountReducedForValueRequiredPercent + WantFaceCount
                        Else
                            PolyCountReducedForValueRequiredPercent = PolyCountReducedForValueRequiredPercent + FaceCount
                        End If
                    Else
                        PolyCountReducedForValueRequiredPercent = PolyCountReducedForValueRequiredPercent + FaceCount
                    End If
                Else
                    PolyCountReducedForValueRequiredPercent = PolyCountReducedForValueRequiredPercent + FaceCount
                End If
            Next

            i = 0
            RaiseEvent UpdateStatus("reducing polygons [3/3]: done", 100)
            Try
                'execute the already made reduce commands
                sucess = At3dPrototypes.At3d_StopReducePolygons(1)
            Catch ex As Exception
                RaiseEvent UpdateStatus("reducing polygons: done.", 100)
                RaiseEvent Done()
                Return
            End Try


            ' Equal totals mean no layer received a smaller target, so another round could change
            ' nothing.
            If PolyCountReducedForValueRequiredPercent = OriginalFaceCount Then
                '  completely reduced
                RaiseEvent UpdateStatus("reducing polygons: done.", 100)
                RaiseEvent Done()
            Else
                'compare with valueRequired and stop or reduce again
                If valueRequired < 5 Then
                    ' The run ends when the kept share is above 0.999 - valueRequired/100 (0.979
                    ' for 2). From 5 upward the limit is 0.99 - valueRequired*0.0006 (0.96 for
                    ' 50).
                    If ((PolyCountReducedForValueRequiredPercent / OriginalFaceCount) > (0.999 - valueRequired * 0.01)) Then
                        RaiseEvent UpdateStatus("reducing polygons: done.", 100)
                        RaiseEvent Done()
                        Return
                    End If
                ElseIf ((PolyCountReducedForValueRequiredPercent / OriginalFaceCount) > (0.99 - valueRequired * 0.0006)) Then
                    RaiseEvent UpdateStatus("reducing polygons: done.", 100)
                    RaiseEvent Done()
                    Return
                End If
                RaiseEvent UpdateStatus("reducing polygons [3/3]...", 100)
                ' Another round runs while the kept total exceeds valueRequired percent of the
                ' starting count, for example more than 20000 of 100000 at 20.
                If PolyCountReducedForValueRequiredPercent > startPolygonCount * valueRequired / 100 Then
                    'reduce again
                    RaiseEvent UpdateStatus("reducing polygons [next round] ...", 0)
                    ReducePolygons(valueRequired, startPolygonCount, at3dData)
                Else
                    RaiseEvent UpdateStatus("reducing polygons: done.", 100)
                    RaiseEvent Done()
                End If
            End If


        End If

    End Sub

End Class
