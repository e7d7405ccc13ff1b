' Holds one name, value and unit triple as strings for a layout object and can copy itself. The
' constructor sets all three to empty strings, so a fresh attribute never returns Nothing.
Imports Valvato.Vistable.TypeLibrary.Primitives

Namespace Structures
Public Class Attribute
    Implements Valvato.Vistable.TypeLibrary.Primitives.ILayoutObjectAttribute

    Public Sub New()
        _name = ""
        _value = ""
        _unit = ""
    End Sub

    Dim _name As String
    Public Property Name As String Implements ILayoutObjectAttribute.Name

        Get
            Return _name
        End Get
        Set(ByVal value As String)
            _name = value
        End Set
    End Property

    Dim _value As String
    Public Property Value As String Implements ILayoutObjectAttribute.Value
        Get
            Return _value
        End Get
        Set(ByVal value As String)
            _value = value
        End Set
    End Property

    Dim _unit As String
    Public Property Unit() As String Implements ILayoutObjectAttribute.Unit
        Get
            Return _unit
        End Get
        Set(ByVal value As String)
            _unit = value
        End Set
    End Property

    ''' <summary>
    ''' Makes a shallow copy; since every field is an immutable string, the copy and the original
    ''' can be edited independently.
    ''' </summary>
    Public Function Clone() As Object Implements ICloneable.Clone
        Return Me.MemberwiseClone
    End Function
End Class
End Namespace
