''' <summary>
''' Sets X and Y distances between objects, reports whether each is valid, marks or unmarks the
''' affected objects, then applies or cancels.
''' </summary>
Public Interface IDistanceDataService
    ReadOnly Property XValidDistance() As Boolean
    ReadOnly Property YValidDistance() As Boolean
    Sub SetDistanceX(ByVal value As Long)
    Sub SetDistanceY(ByVal value As Long)

    Sub Apply()
    Sub Cancel()
    Function PrepareData() As Integer
    Sub MarkObjectsToBeSetToDistance()
    Sub UnmarkObjects()
End Interface
