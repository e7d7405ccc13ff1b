' Name and label display settings, with nullable label flags and font size, plus methods that step
' the font size.
Namespace Primitives
    Public Interface INamedType

#Region "Properties"
        Property Name() As String
        Property ShowLabel() As Boolean?
        Property ShowAreaLabel() As Boolean?
        Property FontSize() As Decimal?
        Sub DecreaseFontSize()
        Sub IncreaseFontSize()
        Sub EqualizeFontSize()

#End Region

    End Interface
End Namespace
