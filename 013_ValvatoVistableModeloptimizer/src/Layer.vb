' Describes one model layer. An 80-byte name buffer identifies the layer, and its first element is
' passed to the At3d native routines that measure bounding size, face count and 2D edge count.
' CalcSizeAndFaceCount fills both size and face count, while CalcMeshSize fills only the size from
' the pseudo-2D extrusion mesh, so whichever ran last decides MeshSize. The face count is cached:
' CalcFaceCount and PolygonCountOriginal query the native side only while it is unset. Color and
' transparency setters raise a saved flag, and the reset methods clear that flag without clearing
' the stored value.
Imports Valvato.Core.Constants

Public Class Layer
    Implements ILayer

    ''' <summary>
    ''' Fixed-length name buffer of 80 bytes. Native calls receive its first element, and Name
    ''' decodes all of it.
    ''' </summary>
    Private _layerName() As Byte
    Private _index As Long
    Private _parentName As String
    Private _size As XYZ
    Private _faceCount As Long
    Private _RGB As CAt3dData.RGB
    Private _RGBSaved As Boolean = False
    Private _transparency As Single
    Private _transparencySaved As Boolean = False
    Private _relSize As Double ' used by model optimizer

    Const LEN_LAYER_NAME As Short = 80

    Private _diffuseColor() As Single
    Private _emissiveColor() As Single

    Public Sub New()
        ' Starts as 80 zero bytes, so Name is all null characters and ToString prints an empty
        ' name. Both colors get three-element arrays.
        ReDim _layerName(LEN_LAYER_NAME - 1)
        _RGBSaved = False
        ReDim Me.Diffuse(2)
        ReDim Me.Emissive(2)
    End Sub

    Public Sub New(index As Long, layerName() As Byte)
        Me._index = index
        ReDim Me._layerName(LEN_LAYER_NAME - 1)
        Me._layerName(LEN_LAYER_NAME - 1) = 0
        ' Copies exactly 80 bytes, so the caller's array must hold at least that many or an
        ' IndexOutOfRangeException is thrown. Any longer input is truncated.
        For i As Short = 0 To LEN_LAYER_NAME - 1
            Me._layerName(i) = layerName(i)
        Next
        Me._RGBSaved = False
        ReDim Me.Diffuse(2)
        ReDim Me.Emissive(2)
    End Sub

    Property Diffuse() As Single() Implements ILayer.Diffuse
        Get
            Return _diffuseColor
        End Get
        Set(value As Single())
            _diffuseColor = value
        End Set
    End Property

    Property Emissive() As Single() Implements ILayer.Emissive
        Get
            Return _emissiveColor
        End Get
        Set(value As Single())
            _emissiveColor = value
        End Set
    End Property

#Region "public functions"
    Public Sub CalcSizeAndFaceCount() Implements ILayer.CalcSizeAndFaceCount
        Dim iMinMax(4) As Integer
        Dim dMinMax(5) As Double

        ' The face count sits in iMinMax(4), and the bounds come as interleaved min/max pairs per
        ' axis. For example, dMinMax(0)=10 and dMinMax(1)=35 give X = 25. On a false result
        ' nothing is changed.
        If At3dPrototypes.At3d_Get_Layer_MinMax(Me._layerName(0), iMinMax(0), dMinMax(0)) Then
            Me._faceCount = iMinMax(4)
            _size.X = dMinMax(1) - dMinMax(0)
            _size.Y = dMinMax(3) - dMinMax(2)
            _size.Z = dMinMax(5) - dMinMax(4)
        End If
    End Sub

    Public Sub CalcFaceCount() Implements ILayer.CalcFaceCount
        ' Recalculates only for a count of zero or less; a new layer starts at 0, so it is counted.
        If _faceCount > 0 Then
            Exit Sub
        End If
        CalcSizeAndFaceCount()
    End Sub

    Public Overrides Function ToString() As String
        Dim sName As String = Name
        Dim cName(256) As String
        Dim i As Short

        ' Stops at the first null character, so trailing padding is dropped. Afterwards i points
        ' past the last copied character, and its cName slot is Nothing, so it adds nothing to the
        ' concatenation.
        For i = 0 To sName.Length - 1
            If sName.Chars(i) = ControlChars.NullChar Then Exit For
            cName(i) = sName.Chars(i)
        Next i
        sName = ""
        For j As Short = 0 To i
            sName = sName & cName(j)
        Next

        ' Math.Round without a mode rounds halves to even, so 2.5 prints as 2. For example, a
        ' layer "Roof" gives "Roof (1200 x 800 x 300 mm ) / 542 Polygon".
        Return sName & " (" &
                CStr(Math.Round(_size.X, 0)) & " x " &
                CStr(Math.Round(_size.Y, 0)) & " x " &
                CStr(Math.Round(_size.Z, 0)) & " mm ) / " &
                CStr(FaceCount) & " Polygon"
    End Function

#End Region

    Public Property Index As Long Implements ILayer.Index
        Get
            Return _index
        End Get
        Set(value As Long)
            _index = value
        End Set
    End Property

    Public ReadOnly Property Name As String Implements ILayer.Name
        Get
            ' Decodes all 80 bytes, trailing nulls included, and any byte above 127 becomes '?'.
            Return New Text.ASCIIEncoding().GetString(_layerName)
        End Get
    End Property

    Public Property ParentName As String Implements ILayer.ParentName
        Get
            Return _parentName
        End Get
        Set(value As String)
            _parentName = value
        End Set
    End Property

    Public Sub CalcMeshSize(at3dData As CAt3dData) Implements ILayer.CalcMeshSize
        At3dPrototypes.At3d_ExtrudePseudo2D_SetLayer(_layerName(0))
        ' This buffer is laid out as min X, Y, Z followed by max X, Y, Z, unlike the interleaved
        ' pairs in CalcSizeAndFaceCount. The face count is left untouched.
        At3dPrototypes.At3d_ExtrudePseudo2D_Get_Mesh_Size(at3dData.extrude2D_minMax(0))
        _size.X = at3dData.extrude2D_minMax(3) - at3dData.extrude2D_minMax(0)
        _size.Y = at3dData.extrude2D_minMax(4) - at3dData.extrude2D_minMax(1)
        _size.Z = at3dData.extrude2D_minMax(5) - at3dData.extrude2D_minMax(2)
    End Sub

    Property LayerName As Byte() Implements ILayer.LayerName
        Get
            Return _layerName
        End Get
        Set(value As Byte())
            ' Stores the given array itself with no copy or length check, so later native calls
            ' and Name work on exactly that array.
            _layerName = value
        End Set
    End Property

    ReadOnly Property MeshSize As XYZ Implements ILayer.MeshSize
        Get
            Return _size
        End Get
    End Property

    ReadOnly Property FaceCount As Long Implements ILayer.FaceCount
        Get
            Return _faceCount
        End Get
    End Property

    Property ColorRGB As CAt3dData.RGB Implements ILayer.ColorRGB
        Get
            Return _RGB
        End Get
        Set(value As CAt3dData.RGB)
            _RGB = value
            _RGBSaved = True
        End Set
    End Property

    ReadOnly Property RGBSet As Boolean Implements ILayer.RGBSet
        Get
            Return _RGBSaved
        End Get
    End Property

    ''' <summary>
    ''' Clears only the flag, and ColorRGB keeps its last value; TransparencyReset treats
    ''' Transparency the same way.
    ''' </summary>
    Public Sub RGBReset() Implements ILayer.RGBReset
        _RGBSaved = False
    End Sub

    Property Transparency As Single Implements ILayer.Transparency
        Get
            Return _transparency
        End Get
        Set(value As Single)
            _transparency = value
            _transparencySaved = True
        End Set
    End Property

    Public Sub TransparencyReset() Implements ILayer.TransparencyReset
        _transparencySaved = False
    End Sub

    ReadOnly Property TransparencySet As Boolean Implements ILayer.TransparencySet
        Get
            Return _transparencySaved
        End Get
    End Property

    Public Property PolygonCountOriginal As Integer Implements ILayer.PolygonCountOriginal
        Get
            ' Only an exact zero triggers a lookup, whereas CalcFaceCount also recomputes negative
            ' counts. A failed native call leaves 0, so every later read retries.
            If _faceCount = 0 Then
                Me.CalcSizeAndFaceCount()
            End If
            ' CInt throws an OverflowException for counts beyond the Int32 range.
            Return CInt(Me._faceCount)
        End Get
        Set(value As Integer)
            ' Writing a positive value here makes CalcFaceCount skip the native query.
            Me._faceCount = value
        End Set
    End Property

    Property RelativeSize As Double Implements ILayer.RelativeSize
        Get
            Return _relSize
        End Get
        Set(value As Double)
            _relSize = value
        End Set
    End Property

    Public ReadOnly Property Edges2DCount As Long Implements ILayer.Edges2DCount
        Get
            ' Queried from the native side on every read, with nothing cached.
            Return CLng(At3dPrototypes.At3d_2DEdgeCount(_layerName(0)))
        End Get
    End Property
End Class
