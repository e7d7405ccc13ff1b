''' <summary>
''' The command-line arguments: keys such as "-source" and the value that follows them.
''' </summary>
Public Class CommandLineArgs

    Private ReadOnly _args As String()

    Public Sub New(args As String())
        _args = If(args, New String() {})
    End Sub

    ''' <summary>True when the key (ignoring case) is among the arguments.</summary>
    Public ReadOnly Property Contains(key As String) As Boolean
        Get
            Return IndexOf(key) >= 0
        End Get
    End Property

    ''' <summary>The value after the key, or Nothing when the key is missing or is the last argument.</summary>
    Default Public ReadOnly Property Item(key As String) As String
        Get
            Dim i = IndexOf(key)
            If i < 0 OrElse i + 1 >= _args.Length Then Return Nothing
            Return _args(i + 1)
        End Get
    End Property

    Private Function IndexOf(key As String) As Integer
        Return Array.FindIndex(_args, Function(a) String.Equals(a, key, StringComparison.OrdinalIgnoreCase))
    End Function

End Class
