''' <summary>
''' Keeps a process-wide map from Guid keys to strings in one shared dictionary that every instance
''' and caller sees; Reset empties it, UpdateItem inserts or overwrites an entry, and ReadItem
''' fetches one.
''' </summary>
Public NotInheritable Class TempObjectTypeCache
    Private Shared _types As Dictionary(Of Guid, String)

    Shared Sub New()
        types = New Dictionary(Of Guid, String)
    End Sub

    Public Sub New()
    End Sub

    Private Shared Property types As Dictionary(Of Guid, String)
        Get
            Return _types
        End Get
        Set(value As Dictionary(Of Guid, String))
            _types = value
        End Set
    End Property

    Public Shared Sub Reset()
        types.Clear()
    End Sub

    ''' <summary>
    ''' On a miss, result is left untouched and False is returned, so callers must check the return
    ''' value before using result.
    ''' </summary>
    Friend Shared Function ReadItem(key As Guid, ByRef result As String) As Boolean
        If types.ContainsKey(key) Then
            result = types(key)
            Return True
        Else
            Return False
        End If
    End Function

    Friend Shared Sub UpdateItem(key As Guid, value As String)
        If types.ContainsKey(key) Then
            types.Remove(key)
        End If
        types.Add(key, value)
    End Sub
End Class
