''' <summary>
''' Text helpers used across the application.
''' </summary>
Public NotInheritable Class Strings

    Private Sub New()
    End Sub

    ''' <summary>A new GUID as text ("D" format, e.g. 0f8fad5b-d9cb-469f-a165-70867728950e).</summary>
    Public Shared Function NewGuid() As String
        Return Guid.NewGuid.ToString
    End Function

    ''' <summary>
    ''' Replaces umlauts and ß in the text: ä → ae, ö → oe, ü → ue, Ä → Ae, Ö → Oe, Ü → Ue, ß → ss.
    ''' </summary>
    ''' <param name="text">The text; it is changed in place.</param>
    ''' <param name="upperCase">True writes the replacement of capital umlauts all in capitals (Ä → AE).</param>
    Public Shared Sub ReplaceUmlaute(ByRef text As String, upperCase As Boolean)
        If text Is Nothing Then Return
        text = text.Replace("ä", "ae").Replace("ö", "oe").Replace("ü", "ue").Replace("ß", "ss")
        text = text.Replace("Ä", If(upperCase, "AE", "Ae")).Replace("Ö", If(upperCase, "OE", "Oe")).Replace("Ü", If(upperCase, "UE", "Ue"))
    End Sub

End Class
