' Picks out the layers of an At3d scene whose extent is small compared with the scene bounds,
' highlights them, and can restore or delete them. Analyse must run first. It stores the shared
' At3d data, loads the layer list, reads the scene bounds, sizes each layer and selects small
' layers, then widens or shrinks that selection by its share of the polygons. ColorSmallLayers,
' ResetColorOfLayers, ResetTranspOfLayers and DeleteSmallLayers then work on the _layers and
' _smallLayers lists it leaves. Original color and transparency are saved on each layer so they
' can be written back later.
Imports System.Text
Imports Valvato.Common

Public Class Optimizer

    ''' <summary>
    ''' Progress runs from 0 to 100; ColorSmallLayers sends an empty message and only progress.
    ''' </summary>
    Public Event UpdateStatus(ByVal message As String, ByVal progress As Double)


    ''' <summary>
    ''' Raised at the end of Analyse with the number of layers left in the selection.
    ''' </summary>
    Public Event SmallLayersChanged(ByVal count As Long)

    ''' <summary>
    ''' Shared by all instances and set by Analyse; SceneBounds reads it, so the bounds are only
    ''' refreshed inside Analyse.
    ''' </summary>
    Private Shared _at3dData As CAt3dData
    Private Shared ascii As System.Text.ASCIIEncoding = New System.Text.ASCIIEncoding()
    Private _TotalPolygons As Long
    Private __layers As List(Of ILayer)
    Private __smallLayers As List(Of ILayer)
    ''' <summary>
    ''' Scene extent per axis, filled by SceneBounds; it stays zero until a read succeeds.
    ''' </summary>
    Private _bounds As XYZ

    Private Property TotalPolygons As Long
        Get
            Return Me._TotalPolygons
        End Get
        Set
            Me._TotalPolygons = Value
        End Set
    End Property

    Private Property _layers As List(Of ILayer)
        Get
            Return Me.__layers
        End Get
        Set
            Me.__layers = Value
        End Set
    End Property

    Private Property _smallLayers As List(Of ILayer)
        Get
            Return Me.__smallLayers
        End Get
        Set
            Me.__smallLayers = Value
        End Set
    End Property

    ''' <summary>
    ''' layers is ByRef: when it is Nothing, the list from getLayers is written back to the caller.
    ''' value is a percentage that drives both the size threshold and the polygon-share check below.
    ''' </summary>
    Public Sub Analyse(ByRef layers As List(Of ILayer), value As Double, ByRef at3dData As CAt3dData)
        Dim totalFaceCount, smallLayersFaceCount As Long

        RaiseEvent UpdateStatus("Analysing ...", 0)

        _at3dData = at3dData
        If layers Is Nothing Then
            layers = getLayers()
        End If
        Me._layers = layers
        ' Bounds must be read before SelectSmallLayers, because every size test divides by them.
        SceneBounds()

        ' calculate each Layers MeshSizes
        ' and also set TotalPolygons for the optimized model
        MeshSizes(Me._layers)
        totalFaceCount = Me.TotalPolygons

        ' get the current smallLayers from the optimized model
        Me.SelectSmallLayers(value)

        ' get the total polygon coungt of the small layer collection
        For Each l As ILayer In Me._smallLayers
            smallLayersFaceCount = smallLayersFaceCount + l.FaceCount
        Next

        ' With value 5, a selection holding more than 10% of the polygons is cut to the round(5%
        ' of layer count) smallest layers, and one holding under 2.5% is rebuilt with value 7.5.
        ' Scenes of 1000 faces or fewer keep the first selection.
        If totalFaceCount > 1000 Then
            ' fall aktuell selektiertes SmallLayer-set mehr als 2-mal zuviele Polygone hat:
            If smallLayersFaceCount / Me.TotalPolygons > 2 * value / 100 Then
                ' => nur die x% kleinsten Layer markieren
                ' nur noch value% der Layer
                ShrinkSmallLayersCollection(Me._smallLayers, Math.Round(Me._layers.Count * value / 100))

                ' falls das aktuelle SmallLayer-set weniger als 0.5 * value% der Polygone hat:
            ElseIf smallLayersFaceCount / Me.TotalPolygons < 0.5 * value / 100 Then
                ' => aktuell selektierte SmallLayers aufloesen
                ' und nun 1.5 * value% der Layer als Selektionskandidaten waehlen
                ' und nochmals selektieren
                Me.SelectSmallLayers(value * 1.5)
            End If

        End If

        RaiseEvent UpdateStatus("Analysing: done", 100)
        RaiseEvent SmallLayersChanged(Me._smallLayers.Count)

    End Sub

    ''' <summary>
    ''' Total from the last MeshSizes run; it is zero before Analyse.
    ''' </summary>
    Public Function Polygons() As Long

        Return TotalPolygons

    End Function

    Public Function Polygons(layers As List(Of ILayer))
        Dim polygonsCount As Long

        If layers Is Nothing Then
            Return 0
        End If

        For Each l As ILayer In layers
            polygonsCount = polygonsCount + l.FaceCount
        Next

        Return polygonsCount

    End Function

    ''' <summary>
    ''' Writes the saved transparency back for each layer in _layers that has one, then clears the
    ''' saved state. Slot 1 of a two-element array carries one layer at a time. Its name is set
    ''' before the read, and only transparency1 changes between the read and the write.
    ''' </summary>
    Public Sub ResetTranspOfLayers()
        Dim data3D() As CAt3dData.Data_3D = Nothing

        ReDim data3D(1)

        For Each l As ILayer In _layers
            If l.TransparencySet Then
                data3D(1).name = ascii.GetString(l.LayerName)
                Transfer_Material_FromDll(1, data3D)
                data3D(1).transparency1 = l.Transparency
                l.TransparencyReset()
                Transfer_Material_ToDll(1, data3D)
            End If
        Next

        data3D = Nothing
    End Sub

    ''' <summary>
    ''' Restores the saved color, and the transparency if one is saved, for layers outside
    ''' smallLayer. A layer without a saved color is skipped even when it has a saved transparency.
    ''' Needs _layers from Analyse.
    ''' </summary>
    Public Sub ResetColorOfLayers(smallLayer As List(Of ILayer))
        Dim data3D() As CAt3dData.Data_3D = Nothing

        ReDim data3D(1)
        Dim j As Integer

        ' reset color of all other layers from last Analysis 
        For Each l As ILayer In _layers

            j = j + 1

            If Not smallLayer.Contains(l) Then
                If l.RGBSet Then
                    data3D(1).name = ascii.GetString(l.LayerName)
                    Transfer_Material_FromDll(1, data3D)
                    If l.RGBSet Then
                        data3D(1).colorRGB = l.ColorRGB
                        l.RGBReset()
                    End If
                    If l.TransparencySet Then
                        data3D(1).transparency1 = l.Transparency
                        l.TransparencyReset()
                    End If
                    Transfer_Material_ToDll(1, data3D)
                End If
            End If
        Next

    End Sub

    ''' <summary>
    ''' Saves each small layer's color and transparency on the layer, then sets it to blue (0,0,1)
    ''' and opaque. Every other layer has its transparency saved and set to 0.9. The first loop
    ''' reports progress 0-50 and the second 50-100. A start result of -1 or lower returns before
    ''' anything changes.
    ''' </summary>
    Public Sub ColorSmallLayers()
        Dim sucess As Integer
        Dim emptyLayerName() As Byte = New Byte(79) {}
        Dim tzgl_Mat As Byte() = New Byte(79) {}
        Dim layerCount As Integer = At3dPrototypes.At3d_LayerCount

        Dim data3D() As CAt3dData.Data_3D
        ' One slot per scene layer, indexed by position in _smallLayers; the loop below stops once
        ' the selection has more entries than slots.
        ReDim data3D(layerCount - 1)

        sucess = At3dPrototypes.At3d_TransferFrom_Start(1)
        If (sucess <= (-1)) Then Return

        Dim i As Integer = -1
        For Each l As ILayer In Me._smallLayers

            i = i + 1
            RaiseEvent UpdateStatus("", Math.Round(50 * (i) / Me._smallLayers.Count))

            If i >= data3D.Length Then
                Exit For
            End If

            data3D(i).name = ascii.GetString(l.LayerName)

            ' Layers under 0.02% of the scene extent in X and in Y or Z, or in both Y and Z, stay
            ' as they are. So do layers whose color is already saved, so a second call does not
            ' replace the saved original with blue.
            If l.MeshSize.X < _bounds.X * 0.0002 And (l.MeshSize.Y < _bounds.Y * 0.0002 Or l.MeshSize.Z < _bounds.Z * 0.0002) Then
                ' do nothing
            ElseIf l.MeshSize.Y < _bounds.Y * 0.0002 And l.MeshSize.Z < _bounds.Z * 0.0002 Then
                ' do nothing
            ElseIf l.RGBSet Then

            Else
                Transfer_Material_FromDll(i, data3D)
                If Not l.RGBSet Then
                    l.ColorRGB = data3D(i).colorRGB
                End If
                If Not l.TransparencySet Then
                    l.Transparency = data3D(i).transparency1
                End If
                data3D(i).colorRGB.red = 0
                data3D(i).colorRGB.green = 0
                data3D(i).colorRGB.blue = 1
                data3D(i).transparency1 = 0

                Transfer_Material_ToDll(i, data3D)
            End If
        Next

        ' transluzentes setzen:

        i = 0
        For Each l As ILayer In Me._layers
            i = i + 1
            RaiseEvent UpdateStatus("", Math.Round(50 + 50 * (i) / _layers.Count))

            ' Layers whose transparency is already saved are skipped, keeping the first saved
            ' value.
            If Not Me._smallLayers.Contains(l) Then
                If Not l.TransparencySet Then
                    ReDim data3D(1)
                    data3D(1).name = ascii.GetString(l.LayerName)
                    Transfer_Material_FromDll(1, data3D)
                    If Not l.TransparencySet Then
                        l.Transparency = data3D(1).transparency1
                    End If
                    data3D(1).transparency1 = 0.9
                    Transfer_Material_ToDll(1, data3D)
                End If
            End If

        Next

        At3dPrototypes.At3d_TransferFrom_Stop()


    End Sub

    ''' <summary>
    ''' Removes each selected layer from the scene through At3d_DeleteLayer, passing the first byte
    ''' of its name buffer, then drops it from both lists. The 1-based Collection copy lets the
    ''' second loop remove items from _smallLayers without iterating that list at the same time.
    ''' _smallLayers ends empty.
    ''' </summary>
    Public Sub DeleteSmallLayers()
        ' delete the selected small layers
        Dim layersToDelete As Collection

        If _smallLayers Is Nothing Then
            ' nothing to do
        ElseIf _smallLayers.Count <= 0 Then
            ' nothing to do
        Else
            layersToDelete = New Collection
            For Each l As ILayer In _smallLayers
                At3dPrototypes.At3d_DeleteLayer(l.LayerName(0))
                layersToDelete.Add(l)
            Next
            For i As Integer = 1 To layersToDelete.Count
                Me._smallLayers.Remove(layersToDelete(i))
                Me._layers.Remove(layersToDelete(i))
            Next
        End If

    End Sub

    ''' <summary>
    ''' Sorts the list in place, ascending by SizeOfLayer, and keeps the first count entries, so the
    ''' smallest layers survive; a count of 0 gives an empty list. When the caller passes the
    ''' _smallLayers property, VB copies the new list back through its setter.
    ''' </summary>
    Private Sub ShrinkSmallLayersCollection(ByRef smallLayers As List(Of ILayer), count As Long)
        Dim i As Long

        'if list has more members than count then shrink it
        smallLayers.Sort(AddressOf CompareLayersBySize)
        Dim newList As New List(Of ILayer)
        For Each l As ILayer In smallLayers
            i = i + 1
            If i > count Then Exit For
            newList.Add(l)
        Next
        smallLayers = newList
    End Sub

    ''' <summary>
    ''' Nothing sorts before any layer; otherwise layers are ordered by SizeOfLayer. Equal sizes
    ''' compare as 0, and List.Sort does not keep their order.
    ''' </summary>
    Private Function CompareLayersBySize(l1 As ILayer, l2 As ILayer) As Integer
        If l1 Is Nothing Then
            If l2 Is Nothing Then
                CompareLayersBySize = 0
            Else
                CompareLayersBySize = -1
            End If
        Else
            If l2 Is Nothing Then
                CompareLayersBySize = 1
            Else
                CompareLayersBySize = SizeOfLayer(l1, _bounds).CompareTo(SizeOfLayer(l2, _bounds))
            End If
        End If
    End Function

    Public ReadOnly Property smallLayers() As List(Of ILayer)
        Get
            Return Me._smallLayers
        End Get
    End Property

    ''' <summary>
    ''' Each layer recomputes its size and face count before the sum, so an empty list sets
    ''' TotalPolygons to 0.
    ''' </summary>
    Private Sub MeshSizes(ByRef layers As List(Of ILayer))

        Dim i As Integer = 0
        Dim totalFaceCount As Long = 0
        For Each l As ILayer In layers
            i = i + 1

            l.CalcSizeAndFaceCount()

            totalFaceCount = totalFaceCount + l.FaceCount
        Next

        Me.TotalPolygons = totalFaceCount

    End Sub

    ''' <summary>
    ''' Replaces the whole selection with a fresh one, so reselecting with a larger value discards
    ''' the old set rather than adding to it. value is narrowed to Short when passed on, so 7.5
    ''' becomes 8.
    ''' </summary>
    Private Sub SelectSmallLayers(value As Double)
        Dim polyCount As Long
        Dim smallLayers As New List(Of ILayer)
        Dim per As Double

        getSmallLayers(value, smallLayers)

        ' get the total polygon count of the small layer collection
        For Each l As ILayer In smallLayers
            polyCount = polyCount + l.FaceCount
        Next
        Try
            per = polyCount / Me.TotalPolygons
        Catch ex As Exception
            per = 0
        Finally
            per = Math.Round(100 * per, 1)
        End Try

        Me._smallLayers = smallLayers

    End Sub

    ''' <summary>
    ''' Appends to selectedLayers and returns its count. Under 50 layers value is quartered and
    ''' under 100 halved, each time rounded back to Short; for example 10 with 30 layers gives 2.5,
    ''' which rounds to 2. The result is then capped at 100.
    ''' </summary>
    Private Function getSmallLayers(value As Short, ByRef selectedLayers As List(Of ILayer)) As Long 'new smalllayer
        ' value is in percent

        If _layers.Count < 50 Then
            value = value / 4
        ElseIf _layers.Count < 100 Then
            value = value / 2
        End If

        If value > 100 Then value = 100

        For Each l As ILayer In _layers
            'try to capture the almost flat and blade like objects like remains of boarding and cantilever
            If Me.TotalPolygons < 20000 AndAlso SizeOfLayer(l, _bounds) < 2 * value AndAlso l.FaceCount > Me.TotalPolygons / 500 Then
                selectedLayers.Add(l)
            End If
            'smallest
            If l.MeshSize.X < 0.0005 * value * _bounds.X Then
                If l.MeshSize.Y < 0.0005 * value * _bounds.Y Or l.MeshSize.Z < 0.0005 * value * _bounds.Z Then
                End If
            ElseIf l.MeshSize.Y < 0.0005 * value * _bounds.Y Then
                If l.MeshSize.X < 0.0005 * value * _bounds.X Or l.MeshSize.Z < 0.0005 * value * _bounds.Z Then
                End If
            ElseIf l.MeshSize.Z < 0.0005 * value * _bounds.Z Then
                If l.MeshSize.X < 0.0005 * value * _bounds.X Or l.MeshSize.Y < 0.0005 * value * _bounds.Y Then
                End If
            End If
            'normal determination
            If SizeOfLayer(l, _bounds) < value AndAlso Not selectedLayers.Contains(l) Then
                If SizeOfLayer(l, _bounds) < 0.5 * value Then
                    'very small, irrespective of polygon count
                    If TotalPolygons < 20000 Then
                        If l.FaceCount > Me.TotalPolygons / 500 Or value <= 3 Or SizeOfLayer(l, _bounds) <= value / 5.5 Then
                            selectedLayers.Add(l)
                        End If
                    Else
                        ' With 100000 faces and value 10, a very small layer needs more than 100
                        ' faces (100000/10^3) or a size of at most 1.
                        If l.FaceCount > Me.TotalPolygons / (value ^ 3) Or value <= 3 Or SizeOfLayer(l, _bounds) <= value / 10 Then
                            selectedLayers.Add(l)
                        End If
                    End If
                Else
                    'small, irrespective of polygon count
                    If TotalPolygons < 20000 Then
                        If l.FaceCount > Me.TotalPolygons / 500 Or value <= 3 Or SizeOfLayer(l, _bounds) <= value / 2 Then
                            selectedLayers.Add(l)
                        End If
                    Else
                        ' With 100000 faces and value 10, a small layer needs more than about 3981
                        ' faces (100000/10^1.4) or a size of at most 5; at value 3 or below every
                        ' candidate is taken.
                        If l.FaceCount > Me.TotalPolygons / (value ^ 1.4) Or value <= 3 Or SizeOfLayer(l, _bounds) <= value / 2 Then
                            selectedLayers.Add(l)
                        End If
                    End If
                End If
            End If
        Next

        Return selectedLayers.Count

    End Function

    ''' <summary>
    ''' Passes the first field of meshToLandscape by reference, then reads the sizes from that
    ''' structure. Only a nonzero result copies them, rounded to six decimals, into _bounds;
    ''' otherwise the previous bounds stay.
    ''' </summary>
    Private Sub SceneBounds()
        Dim ret As Integer

        ' scene bounding box
        ret = At3dPrototypes.At3d_Get_Mesh_To_Landscape_Size(_at3dData.meshToLandscape.minX)
        If (ret <> 0) Then
            _bounds.X = Math.Round(_at3dData.meshToLandscape.sizeX, 6)
            _bounds.Y = Math.Round(_at3dData.meshToLandscape.sizeY, 6)
            _bounds.Z = Math.Round(_at3dData.meshToLandscape.sizeZ, 6)
        End If

    End Sub

    ''' <summary>
    ''' Returns the largest ratio of layer extent to scene extent over the three axes, in percent. A
    ''' 5 x 2 x 1 layer in a 100 x 100 x 10 scene gives ratios 0.05, 0.02 and 0.1, so the result is
    ''' 10. A zero axis in _bounds is set to 1 to avoid dividing by zero.
    ''' </summary>
    Private Function SizeOfLayer(l As ILayer, bounds As XYZ) As Double
        Dim result As Double
        Dim temp As Double

        If _bounds.X = 0 Then _bounds.X = 1
        If _bounds.Y = 0 Then _bounds.Y = 1
        If _bounds.Z = 0 Then _bounds.Z = 1

        temp = l.MeshSize.X / _bounds.X
        result = temp
        temp = l.MeshSize.Y / _bounds.Y
        If temp > result Then result = temp
        temp = l.MeshSize.Z / _bounds.Z
        If temp > result Then result = temp

        'for tower like things (grid)
        If result < 0.1 Then
            Dim layerCounts(4) As Integer
            Dim layerMinMax(5) As Double
            Dim sceneMinMax(5) As Double
            At3dPrototypes.At3d_GetObjectMinMax(sceneMinMax(0))
            At3dPrototypes.At3d_Get_Layer_MinMax(l.LayerName(0), layerCounts(0), layerMinMax(0))

            If layerMinMax(1) > sceneMinMax(0) + 0.98 * (Math.Abs(sceneMinMax(1) - sceneMinMax(0))) Then
                result = 1
            ElseIf layerMinMax(0) < sceneMinMax(0) + 0.02 * (Math.Abs(sceneMinMax(1) - sceneMinMax(0))) Then
                result = 1
            ElseIf layerMinMax(3) > sceneMinMax(2) + 0.98 * (Math.Abs(sceneMinMax(3) - sceneMinMax(2))) Then
                result = 1
            ElseIf layerMinMax(2) < sceneMinMax(2) + 0.02 * (Math.Abs(sceneMinMax(3) - sceneMinMax(2))) Then
                result = 1
            ElseIf layerMinMax(5) > sceneMinMax(4) + 0.98 * (Math.Abs(sceneMinMax(5) - sceneMinMax(4))) Then
                result = 1
            ElseIf layerMinMax(4) < sceneMinMax(4) + 0.02 * (Math.Abs(sceneMinMax(5) - sceneMinMax(4))) Then
                result = 1
            End If
        End If

        Return result * 100
    End Function

End Class
