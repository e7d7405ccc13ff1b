''' <summary>
''' Replacement switches (keep name, adapt size, merge to one), each with its own enabled flag, plus
''' the name of the first item in the shape store and its counts.
''' </summary>
Public Interface IReplacementOptions
    Property IsKeepNameEnabled As Boolean
    Property IsKeepNameAvailable As Boolean
    Property KeepName As Boolean

    Property IsAdaptSizeEnabled As Boolean
    Property AdaptSize As Boolean

    Property NameOfFirstItemInShapeStore As String
    Property ShapeStoreCount As Integer
    Property ShapeStoreCountSingleObject As Integer

    Property IsMergeToOneEnabled As Boolean
    Property MergeToOne As Boolean
End Interface
