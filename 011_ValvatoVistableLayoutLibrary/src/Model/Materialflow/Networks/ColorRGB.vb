' RGB colour value whose three channels are kept within 0 to 255; a default instance has all
' channels at 0.
Namespace Model.Materialflow.Networks
    Public Structure ColorRGB
        Private _R As Integer
        Private _G As Integer
        Private _B As Integer

        Public Property R As Integer
            Get
                Return _R
            End Get
            Set(value As Integer)
                ' Out-of-range input is dropped without error and the previous value stays, so
                ' setting R to 300 after R = 10 leaves R at 10. G and B behave the same way.
                If value >= 0 AndAlso value <= 255 Then
                    _R = value
                End If
            End Set
        End Property

        Public Property G As Integer
            Get
                Return _G
            End Get
            Set(value As Integer)
                If value >= 0 AndAlso value <= 255 Then
                    _G = value
                End If
            End Set
        End Property

        Public Property B As Integer
            Get
                Return _B
            End Get
            Set(value As Integer)
                If value >= 0 AndAlso value <= 255 Then
                    _B = value
                End If
            End Set
        End Property
    End Structure
End Namespace
