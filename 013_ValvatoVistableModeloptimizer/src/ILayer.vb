''' <summary>
''' Describes a mesh layer: name, index, extents, face and edge counts, colour and transparency.
''' Services reads MeshSize for shape and relative-size tests, and calls CalcSizeAndFaceCount before
''' summing FaceCount.
''' </summary>
Public Interface ILayer

    Property LayerName() As Byte()
    ReadOnly Property Name() As String
    Property Index() As Long

    ReadOnly Property MeshSize() As XYZ
    ReadOnly Property FaceCount() As Long
    ''' <summary>
    ''' Services sums this across layers without recalculating first.
    ''' </summary>
    ReadOnly Property Edges2DCount() As Long
    ReadOnly Property RGBSet() As Boolean
    ReadOnly Property TransparencySet() As Boolean
    Property Diffuse() As Single()
    Property Emissive() As Single()
    Property ParentName() As String


    Sub CalcMeshSize(ByVal at3dData As CAt3dData)
    Sub CalcFaceCount()
    Sub RGBReset()
    Sub TransparencyReset()
    Sub CalcSizeAndFaceCount()

    Property ColorRGB() As CAt3dData.RGB
    Property Transparency() As Single
    Property PolygonCountOriginal() As Integer
    Property RelativeSize() As Double

End Interface
