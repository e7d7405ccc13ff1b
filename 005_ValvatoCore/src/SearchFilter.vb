''' <summary>
''' Ranks text against space-separated search words. Setting Pattern stores the words in lower case,
''' Score adds points for each word found, and both Filter overloads accept when no words are set or
''' the score is positive. A word at the start of the text or after whitespace earns 3 plus a bonus
''' that shrinks with its position, and one found elsewhere earns 1.
''' </summary>
Public Class SearchFilter
    Private patterns As New List(Of String)
    Public Overridable WriteOnly Property Pattern() As String
        Set(ByVal value As String)
            patterns.Clear()
            Dim splitted As String() = Split(value, " ")
            For Each part As String In splitted
                If part.Length > 0 Then
                    patterns.Add(part.Trim().ToLower())
                End If
            Next
        End Set
    End Property

    Public Overridable Function Score(ByVal search As String) As Integer
        Dim result As Integer = 0
        ' The bonus runs from Count-1 for the first word down to 0 for the last, e.g. pattern "ab
        ' cd" against "ab xcd" gives 3+1 for "ab" and 1 for "cd", a total of 5.
        Dim indexscore As Integer = patterns.Count - 1
        For Each part As String In patterns
            Dim indexof As Integer = search.ToLower().IndexOf(part, StringComparison.Ordinal)
            If indexof = 0 Then
                result += 3 + indexscore
            ElseIf indexof > 0 AndAlso String.IsNullOrWhiteSpace(search.ToLower()(indexof - 1)) Then
                result += 3 + indexscore
            ElseIf indexof > 0 Then
                result += 1
            ElseIf search.ToLower().Contains(part) Then
                result += 2 + indexscore
            End If
            indexscore -= 1
        Next
        Return result
    End Function

    Public Overridable Function Filter(ByVal search As String) As Boolean
        Return patterns.Count = 0 OrElse Score(search) > 0
    End Function

    Public Overridable Function Filter(ByVal search As String, ByRef result As ISearchResult) As Boolean
        result.Score = Score(search)
        Return patterns.Count = 0 OrElse result.Score > 0
    End Function
End Class
