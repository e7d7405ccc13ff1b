' Defines two geometric value holders used by the transfer objects. The first is a three-component
' size structure whose width, length and height feed derived Area and Volume. The second is a
' position class with optional coordinates, serialized through its data-contract members and
' compared component by component.
Imports System.Runtime.Serialization


<Serializable>
Public Structure Cartesian3Dimension
    Public Sub New(x As Double, y As Double, z As Double)
        _x = x
        _y = y
        _z = z
    End Sub

    ''' <summary>
    ''' Height is set to zero here, so Volume of a size built this way is 0 while Area is still
    ''' meaningful.
    ''' </summary>
    Public Sub New(x As Double, y As Double)
        _x = x
        _y = y
        _z = 0
    End Sub

    Private _x As Double

    Public Property Width() As Double
        Get
            Return _x
        End Get
        Set(value As Double)
            _x = value
        End Set
    End Property

    Private _y As Double

    Public Property Length() As Double
        Get
            Return _y
        End Get
        Set(value As Double)
            _y = value
        End Set
    End Property

    Private _z As Double

    Public Property Height() As Double
        Get
            Return _z
        End Get
        Set(value As Double)
            _z = value
        End Set
    End Property

    ''' <summary>
    ''' The footprint uses only width and length, so width 2 and length 3 give 6 whatever the
    ''' height.
    ''' </summary>
    Public ReadOnly Property Area() As Double
        Get
            Return _x * _y
        End Get
    End Property

    ''' <summary>
    ''' For 2 by 3 by 4 this returns 24.
    ''' </summary>
    Public ReadOnly Property Volume() As Double
        Get
            Return _x * _y * _z
        End Get
    End Property
End Structure

<DataContract>
<Serializable>
Public Class Position
    Public Sub New(xValueInMM As Double?, yValueInMM As Double?, zValueInMM As Double?)
        X = xValueInMM
        Y = yValueInMM
        Z = zValueInMM
    End Sub

    ''' <summary>
    ''' Z stays Nothing here, so it prints as empty in ToString and equals only another missing Z.
    ''' </summary>
    Public Sub New(xValue As Double?, yValue As Double?)
        X = xValue
        Y = yValue
    End Sub

    <DataMember> _
    Public Property X() As Double?
    <DataMember> _
    Public Property Y() As Double?
    <DataMember> _
    Public Property Z() As Double?

    ''' <summary>
    ''' Nullable.Equals counts two missing values as equal and a missing value as unequal to any
    ''' number, so (1,2,Nothing) equals (1,2,Nothing) but not (1,2,0).
    ''' </summary>
    Public Shared Operator =(a As Position, b As Position) As Boolean
        Return Nullable.Equals(a.X, b.X) AndAlso Nullable.Equals(a.Y, b.Y) AndAlso Nullable.Equals(a.Z, b.Z)
    End Operator

    Public Shared Operator <>(a As Position, b As Position) As Boolean
        Return Not a = b
    End Operator

    ''' <summary>
    '''     String representation of <see cref="Position" /> object.
    ''' </summary>
    Public Overrides Function ToString() As String
        ' A missing coordinate formats as an empty field, so (1,2,Nothing) gives "1,2,".
        Return [String].Format("{0},{1},{2}", X, Y, Z)
    End Function
End Class
