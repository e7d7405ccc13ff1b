''' <summary>
''' Represents a 2D BoundingBox
''' </summary>
Public Class BoundingBox2D
    Implements IBoundingBoxResult
    ''' <summary>
    ''' All four edges are 0: a zero-size box at the origin, so Width and Height are 0.
    ''' </summary>
    Public Sub New()
        Left = 0
        Right = 0
        Bottom = 0
        Top = 0
    End Sub

    ''' <summary>
    ''' Arguments are ordered left, top, right, bottom; swapping top and bottom makes Height
    ''' negative.
    ''' </summary>
    Public Sub New(left As Single, top As Single, right As Single, bottom As Single)
        Me.Left = left
        Me.Top = top
        Me.Right = right
        Me.Bottom = bottom
    End Sub

    Dim _Left, _Right, _Bottom, _Top As Single

    ''' <summary>
    ''' Returns the left coordinate of the Bounding Box
    ''' </summary>
    Public Property Left() As Single Implements IBoundingBoxResult.Left
        Get
            Return _Left
        End Get
        Set(ByVal value As Single)
            _Left = value
        End Set
    End Property

    ''' <summary>
    ''' Returns the right coordinate of the Bounding Box
    ''' </summary>
    Public Property Right() As Single Implements IBoundingBoxResult.Right
        Get
            Return _Right
        End Get
        Set(ByVal value As Single)
            _Right = value
        End Set
    End Property

    ''' <summary>
    ''' Returns the bottom coordinate of the Bounding Box
    ''' </summary>
    Public Property Bottom() As Single Implements IBoundingBoxResult.Bottom
        Get
            Return _Bottom
        End Get
        Set(ByVal value As Single)
            _Bottom = value
        End Set
    End Property

    ''' <summary>
    ''' Returns the top coordinate of the Bounding Box
    ''' </summary>
    Public Property Top() As Single Implements IBoundingBoxResult.Top
        Get
            Return _Top
        End Get
        Set(ByVal value As Single)
            _Top = value
        End Set
    End Property

    ''' <summary>
    ''' Returns the width of the Bounding Box
    ''' </summary>
    Public ReadOnly Property Width() As Double Implements IBoundingBoxResult.Width
        Get
            ' Not clamped, so Right less than Left gives a negative width. Example: Left 10
            ' and Right 40 give 30.
            Width = Right - Left
        End Get
    End Property

    ''' <summary>
    ''' Returns the height of the Bounding Box
    ''' </summary>
    Public ReadOnly Property Height() As Double Implements IBoundingBoxResult.Height
        Get
            ' Top must be the larger value for a positive height. Example: Bottom 5 and Top 25
            ' give 20.
            Height = Top - Bottom
        End Get
    End Property


    ''' <summary>
    ''' Changes the given box in place and returns that same instance, so after c = b * 2 both
    ''' names refer to the scaled box. Scaling is about the origin: Left 10 and Right 30 times 2
    ''' give 20 and 60, so the box moves as well as grows. Nothing as bb throws
    ''' NullReferenceException.
    ''' </summary>
    Public Shared Operator *(ByVal bb As BoundingBox2D, ByVal factor As Decimal) As IBoundingBoxResult
        ' Each edge is Single, and Single times Decimal yields Single, so the result keeps
        ' Single precision.
        bb.Left *= factor
        bb.Right *= factor
        bb.Top *= factor
        bb.Bottom *= factor

        Return bb
    End Operator

End Class


''' <summary>
''' Represents a 2DBoundingBox in milimeters
''' </summary>
Public Class BoundingBox2DInMM
    Implements IBoundingBoxResult
    ''' <summary>
    ''' Same zero-size default as BoundingBox2D. This class shares only IBoundingBoxResult with
    ''' BoundingBox2D and has no multiply operator.
    ''' </summary>
    Public Sub New()
        Left = 0
        Right = 0
        Top = 0
        Bottom = 0
    End Sub

    ''' <summary>
    ''' Same left, top, right, bottom argument order as BoundingBox2D.
    ''' </summary>
    Public Sub New(left As Single, top As Single, right As Single, bottom As Single)
        Me.Left = left
        Me.Top = top
        Me.Right = right
        Me.Bottom = bottom
    End Sub

    Dim _Left, _Right, _Top, _Bottom As Single

    ''' <summary>
    ''' Left coordinate of the Bounding Box
    ''' </summary>
    Public Property Left() As Single Implements IBoundingBoxResult.Left
        Get
            Return _Left
        End Get
        Set(ByVal value As Single)
            _Left = value
        End Set
    End Property

    ''' <summary>
    ''' Right coordinate of the Bounding Box
    ''' </summary>
    Public Property Right() As Single Implements IBoundingBoxResult.Right
        Get
            Return _Right
        End Get
        Set(ByVal value As Single)
            _Right = value
        End Set
    End Property

    ''' <summary>
    ''' Top coordinate of the Bounding Box
    ''' </summary>
    Public Property Top() As Single Implements IBoundingBoxResult.Top
        Get
            Return _Top
        End Get
        Set(ByVal value As Single)
            _Top = value
        End Set
    End Property

    ''' <summary>
    ''' Bottom coordinate of the Bounding Box
    ''' </summary>
    Public Property Bottom() As Single Implements IBoundingBoxResult.Bottom
        Get
            Return _Bottom
        End Get
        Set(ByVal value As Single)
            _Bottom = value
        End Set
    End Property

    ''' <summary>
    ''' Width of the Bounding Box
    ''' </summary>
    Public ReadOnly Property Width() As Double Implements IBoundingBoxResult.Width
        Get
            ' Negative when Right is less than Left, as in BoundingBox2D.
            Width = Right - Left
        End Get
    End Property

    ''' <summary>
    ''' Height of teh Bounding Box
    ''' </summary>
    Public ReadOnly Property Height() As Double Implements IBoundingBoxResult.Height
        Get
            ' Positive only when Top is greater than Bottom.
            Height = Top - Bottom
        End Get
    End Property

End Class
