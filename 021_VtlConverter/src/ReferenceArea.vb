' Copies a polygon's relative vertices, position and rotation angle into an object that can be
' serialized by data contract. The constructor reads everything from the polygon once, and later
' changes to the polygon's position or angle are not picked up.
Imports System.Runtime.Serialization
Imports Valvato.Vistable.TypeLibrary
Imports Valvato.Vistable.TypeLibrary.LayoutObjectTypes

<DataContract(IsReference:=True, Name:="ReferenceArea", Namespace:="http://schemas.valvato.de/vistable/typeLibrary")>
Public Class ReferenceArea
    Private _VerticesRelative As List(Of Position)
    Private _PosX As Integer
    Private _PosY As Integer
    Private _Angle As Double

    ''' <summary>
    ''' The polygon must not be Nothing, because the first property access would then throw a
    ''' NullReferenceException.
    ''' </summary>
    Public Sub New(ByVal polygon As IPolygon)

        ' The list the polygon returns is kept as is, with no copy made here, so edits to it are
        ' seen through this property.
        Me.VerticesRelative = polygon.VerticesRelative
        Me.PosX = polygon.PosX
        Me.PosY = polygon.PosY
        Me.Angle = polygon.Angle

    End Sub


    ''' <summary>
    ''' The data members sit on the properties rather than the fields, so serialization reads and
    ''' writes through these accessors.
    ''' </summary>
    <DataMember(Name:="VerticesRelative")>
    Public Property VerticesRelative() As List(Of Position)
        Get
            Return Me._VerticesRelative
        End Get

        Set(value As List(Of Position))
            Me._VerticesRelative = value
        End Set
    End Property

    <DataMember(Name:="PosX")>
    Public Property PosX() As Integer
        Get
            Return Me._PosX
        End Get

        Set(value As Integer)
            Me._PosX = value
        End Set
    End Property

    <DataMember(Name:="PosY")>
    Public Property PosY() As Integer
        Get
            Return Me._PosY
        End Get

        Set(value As Integer)
            Me._PosY = value
        End Set
    End Property

    <DataMember(Name:="Angle")>
    Public Property Angle() As Double
        Get
            Return Me._Angle
        End Get

        Set(value As Double)
            Me._Angle = value
        End Set
    End Property

End Class
