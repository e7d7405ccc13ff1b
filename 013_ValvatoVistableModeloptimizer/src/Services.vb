Imports System.IO

Public Module Services

    ''' <summary>
    '''     Get the bounding box of the scene
    ''' </summary>
    Public Function SceneBounds(ByRef at3dData As CAt3dData) As XYZ

        Dim scene As New XYZ

        ' Only a nonzero result from the library counts as success; otherwise all three sizes stay
        ' 0, which SizeOfLayer would treat as 1.
        If At3dPrototypes.At3d_Get_Mesh_To_Landscape_Size(at3dData.meshToLandscape.minX) <> 0 Then
            scene.X = Math.Round(at3dData.meshToLandscape.sizeX, 6) ''NB: Bug in the dll - hardcoded rounding to 6 digits is used in order to get OF with desired precision
            scene.Y = Math.Round(at3dData.meshToLandscape.sizeY, 6)
            scene.Z = Math.Round(at3dData.meshToLandscape.sizeZ, 6)
        End If

        Return scene
    End Function

    ''' <summary>
    '''     Determine wether a layer is predominantly tubular in shape
    ''' </summary>
    Public Function isTubular(l As ILayer, total As XYZ) As Boolean

        ' Tubular means the long side exceeds five times each other side; e.g. 10 x 1.5 x 1.9
        ' passes, since 10 * 0.2 = 2 beats both.
        Dim threshold As Double = 0.2

        If l.MeshSize.X * threshold > l.MeshSize.Y Then
            If l.MeshSize.X * threshold > l.MeshSize.Z Then
                Return True
            End If
        End If
        If l.MeshSize.Y * threshold > l.MeshSize.X Then
            If l.MeshSize.Y * threshold > l.MeshSize.Z Then
                Return True
            End If
        End If
        If l.MeshSize.Z * threshold > l.MeshSize.X Then
            If l.MeshSize.Z * threshold > l.MeshSize.Y Then
                Return True
            End If
        End If


        Return False
    End Function

    ''' <summary>
    '''     Determine wether a layer is predominantly flat plane in shape (like a floor or wall)
    ''' </summary>
    Public Function isPlane(l As ILayer)

        Dim lenght As Double

        Dim width As Double
        Dim heigth As Double
        Dim threshold As Double = 0.1

        ' These branches sort the sides so lenght is the largest, width the middle and heigth the
        ' smallest.
        If l.MeshSize.X > l.MeshSize.Y Then
            If l.MeshSize.X > l.MeshSize.Z Then
                lenght = l.MeshSize.X

                If l.MeshSize.Y > l.MeshSize.Z Then
                    heigth = l.MeshSize.Z
                    width = l.MeshSize.Y
                Else
                    heigth = l.MeshSize.Y
                    width = l.MeshSize.Z
                End If
            Else
                width = l.MeshSize.X
                If l.MeshSize.Y > l.MeshSize.Z Then
                    heigth = l.MeshSize.Z
                    lenght = l.MeshSize.Y
                Else
                    heigth = l.MeshSize.Y
                    lenght = l.MeshSize.Z
                End If

            End If
        Else
            If l.MeshSize.Y > l.MeshSize.Z Then
                lenght = l.MeshSize.Y

                If l.MeshSize.X > l.MeshSize.Z Then
                    heigth = l.MeshSize.Z
                    width = l.MeshSize.X
                Else
                    heigth = l.MeshSize.X
                    width = l.MeshSize.Z
                End If
            Else
                width = l.MeshSize.Y
                If l.MeshSize.X > l.MeshSize.Z Then
                    heigth = l.MeshSize.Z
                    lenght = l.MeshSize.X
                Else
                    heigth = l.MeshSize.X
                    lenght = l.MeshSize.Z
                End If
            End If
        End If

        ' Flat needs heigth under a tenth of lenght and under width * width / lenght; 10 x 4 x 0.5
        ' passes (0.5 < 1 and 0.5 < 1.6).
        If (lenght * threshold) > heigth Then
            ' This test rejects narrow strips: 10 x 1 x 0.5 gives 1 * 1 / 10 = 0.1, below 0.5, so
            ' False.
            If heigth < (width * (width / lenght)) Then
                Return True
            End If
        End If

        Return False
    End Function

    ''' <summary>
    '''     Get the layers of the scene, as Manager.Layers lists them
    ''' </summary>
    Public Function getLayers() As List(Of ILayer)
        Return Manager.Layers
    End Function

    ''' <summary>
    '''     Get the triangle count of the scene
    ''' </summary>
    Public Function PolygonCount() As Long

        Dim polyCnt As Long = 0

        ' Each layer is recalculated before it is added, so the sum reflects current geometry; no
        ' layers gives 0.
        For Each layer As ILayer In getLayers()
            layer.CalcSizeAndFaceCount()
            polyCnt += layer.FaceCount
        Next

        PolygonCount = polyCnt

    End Function

    ''' <summary>
    '''     Get the 2D edge count of the scene - this is used to estimate the performance when rendering the scene
    ''' </summary>
    Public Function Edges2DCount() As Long

        Dim edges2DCnt As Long = 0

        ' Unlike PolygonCount, nothing is recalculated; each layer's Edges2DCount is summed as it
        ' stands.
        For Each layer As ILayer In getLayers()

            edges2DCnt += layer.Edges2DCount
        Next

        Edges2DCount = edges2DCnt

    End Function

    ''' <summary>Get the index of the output type used by the At3dPrototypes.At3d_WriteToFile_Vx functions. Returns <em>At3d_OutType.At3d_OutType_Undefined</em> if filename is not supported.</summary>
    Friend Function OutIndexFromFileName(filename As String, Optional ByVal preferVrml2 As Boolean = True) As At3dPrototypes.At3d_OutType

        ' Built only to read its outExt and outType tables, which share indexes.
        Dim at3dData As New CAt3dData()
        Dim outIdx As Integer

        For outIdx = 0 To at3dData.outExt.Length - 1
            If Not at3dData.outExt(outIdx) Is Nothing Then
                ' Path.GetExtension keeps the leading dot, so outExt entries must be in that form;
                ' case is ignored and the first match wins. A Nothing filename makes ToLower
                ' throw.
                If at3dData.outExt(outIdx).ToLower = Path.GetExtension(filename).ToLower Then
                    ' With preferVrml2 the next index is returned, so the table order around the
                    ' VRML2 entry matters.
                    If at3dData.outType(outIdx) = At3dPrototypes.At3d_OutType.At3d_OutType_VRML2_WRL Then
                        If preferVrml2 Then
                            OutIndexFromFileName = outIdx + 1
                            Exit Function
                        Else
                            OutIndexFromFileName = outIdx
                            Exit Function
                        End If
                    Else
                        at3dData = Nothing
                        OutIndexFromFileName = outIdx
                        Exit Function
                    End If
                End If
            End If
        Next
        at3dData = Nothing
        OutIndexFromFileName = At3dPrototypes.At3d_OutType.At3d_OutType_Undefined

    End Function

    ''' <summary>
    '''     Transfer material properties from the unmanaged At3dData.dll to a the Data_3D object
    ''' </summary>
    Public Sub Transfer_Material_FromDll(index As Integer, dataList() As CAt3dData.Data_3D)

        Dim nameBytes(0 To 79) As Byte
        Dim ascii As New System.Text.ASCIIEncoding

        ' GetBytes copies the name into the zero-filled 80-byte buffer, non-ASCII characters
        ' becoming '?', so the library reads the name up to a terminating zero; a name over 80
        ' characters throws.
        ascii.GetBytes(dataList(index).name, 0, dataList(index).name.Length, nameBytes, 0)

        ' Each call reads one At3d_MaterialSet setting into the matching field of dataList(index).
        Call At3dPrototypes.At3d_GetMaterial_F3(nameBytes(0), At3dPrototypes.At3d_MaterialSet.At3d_DiffuseColor_F3,
                                                dataList(index).colorRGB.red)
        Call At3dPrototypes.At3d_GetMaterial_F1(nameBytes(0), At3dPrototypes.At3d_MaterialSet.At3d_Transparency1_F1,
                                                dataList(index).transparency1)
        Call At3dPrototypes.At3d_GetMaterial_F3(nameBytes(0), At3dPrototypes.At3d_MaterialSet.At3d_Transparency_F3,
                                                dataList(index).transparencyRGB.red)
        Call At3dPrototypes.At3d_GetMaterial_I1(nameBytes(0), At3dPrototypes.At3d_MaterialSet.At3d_DoubleSided_I1,
                                                dataList(index).doubleSided)
    End Sub

    ''' <summary>
    '''     Transfer material properties from a the Data_3D object to the unmanaged At3dData.dll
    ''' </summary>
    Public Sub Transfer_Material_ToDll(index As Integer, dataList() As CAt3dData.Data_3D)

        Dim ascii As New System.Text.ASCIIEncoding
        Dim nameBytes(0 To 79) As Byte
        Dim colOption As Integer = 0

        ' Same copy of the name into the 80-byte buffer as in Transfer_Material_FromDll.
        ascii.GetBytes(dataList(index).name, 0, dataList(index).name.Length, nameBytes, 0)

        Dim RGBColorSet As Integer = 1
        Dim trans As Short = 1
        Dim ds As Short = 1
        Dim rgbt As Short = 1

        If RGBColorSet = 1 Then
            colOption = 1
        End If

        If rgbt = 1 Then
            colOption = 1
        End If

        If trans = 1 Then
            colOption = 1
        End If

        If ds = 1 Then
            colOption = 1
        End If

        If colOption = 1 Then

            Call At3dPrototypes.At3d_SetMaterial_F3(nameBytes(0), At3dPrototypes.At3d_MaterialSet.At3d_DiffuseColor_F3, dataList(index).colorRGB.red)
        End If

        If trans = 1 Then
            Call At3dPrototypes.At3d_SetMaterial_F1(nameBytes(0), At3dPrototypes.At3d_MaterialSet.At3d_Transparency1_F1, dataList(index).transparency1)
        Else
            Call At3dPrototypes.At3d_SetMaterial_F3(nameBytes(0), At3dPrototypes.At3d_MaterialSet.At3d_Transparency_F3, dataList(index).transparencyRGB.red)
        End If

        Call At3dPrototypes.At3d_SetMaterial_I1(nameBytes(0), At3dPrototypes.At3d_MaterialSet.At3d_DoubleSided_I1, dataList(index).doubleSided)

    End Sub

    ''' <summary>
    '''     The relative size of a layer, given the bounds of the scene.
    ''' </summary>
    Public Function SizeOfLayer(l As ILayer, bounds As XYZ) As Double

        ' A zero scene axis becomes 1 so each ratio stays finite rather than Infinity or NaN.
        If bounds.X = 0 Then
            bounds.X = 1
        End If

        If bounds.Y = 0 Then
            bounds.Y = 1
        End If

        If bounds.Z = 0 Then
            bounds.Z = 1
        End If
        Dim relSize As Double = l.MeshSize.X / bounds.X
        Dim other As Double

        ' The largest per-axis ratio wins: a 2 x 5 x 1 layer in a 10 x 10 x 10 scene gives 0.5, so
        ' 50. Nothing caps it at 100.
        SizeOfLayer = relSize

        other = l.MeshSize.Y / bounds.Y
        If other > SizeOfLayer Then
            SizeOfLayer = other
        End If

        other = l.MeshSize.Z / bounds.Z
        If other > SizeOfLayer Then
            SizeOfLayer = other
        End If
        'Now a percentage between [0,100]
        SizeOfLayer = SizeOfLayer * 100

    End Function

End Module
