''' <summary>
''' Implemented by items ranked by SearchFilter; Filter stores the computed score here.
''' </summary>
Public Interface ISearchResult

    ''' <summary>
    ''' score value indicating how close result fits to given pattern (higher is better)
    ''' </summary>
    Property Score() As Integer
End Interface
