Public NotInheritable Class ReferencePoint
    'Must start with Value 0 because we might use dropdown controls in Gui
    Public Enum Compass As Integer
        ''' <summary>
        ''' Later members count up implicitly (Center = 4), so their order is the dropdown order.
        ''' </summary>
        TopLeft = 0
        TopRight
        BottomLeft
        BottomRight
        Center
    End Enum
End Class
