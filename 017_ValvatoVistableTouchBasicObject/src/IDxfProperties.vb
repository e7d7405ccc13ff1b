''' <summary>
''' Exposes initial width and height as strings, plus a line count.
''' </summary>
Public Interface IDxfProperties

    ReadOnly Property InitialWidth() As String
    ReadOnly Property InitialHeight() As String
    ReadOnly Property LinesCount() As Long


End Interface
