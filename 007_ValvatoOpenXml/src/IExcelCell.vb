''' <summary>
''' Public interface representing a cell with a value an optionally with an background color
''' </summary>
''' <remarks>only c# code style classes should really implement this interface</remarks>
Public Interface IExcelCell

    ''' <summary>
    ''' the actual value. Field is nullable but validation should prevent it.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Property Value As String

    ''' <summary>
    ''' there can be color settings which are to be treated as background colors
    ''' </summary>
    ''' <value>color</value>
    ''' <returns>background color as String</returns>
    ''' <remarks></remarks>
    Property Background As String

End Interface
