Public Module TypeLibrary

    ''' <summary>
    '''     Compression level
    ''' </summary>
    Public Enum Compression
        none = 0
        low = 1
        moderate = 2
        aggresive = 3
    End Enum

    ''' <summary>
    '''     View position
    ''' </summary>
    Public Enum ViewPosition
        front = 0
        back = 1
        left = 2
        right = 3
        top = 4
        bottom = 5
    End Enum

    ''' <summary>
    '''     Parallel or Perspective view
    ''' </summary>
    Public Enum ViewType
        perspective = 0
        parallel = 1
    End Enum

    ''' <summary>
    '''     2D output file type sub
    ''' </summary>
    Public Enum FileType2D
        SVG = 0
        DXF = 1
    End Enum

    ''' <summary>
    ''' Nested in the module, so this is a separate type from the namespace-level XYZ despite
    ''' identical fields; values of one don't convert to the other.
    ''' </summary>
    Public Structure XYZ
        Public X As Double
        Public Y As Double
        Public Z As Double
    End Structure

End Module
