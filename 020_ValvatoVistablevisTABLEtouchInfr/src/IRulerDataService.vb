''' <summary>
''' Declares interactive ruler dimensioning. StartCreatingDimension picks horizontal, vertical or
''' diagonal from the nested enum, MouseUp supplies points that NumberOfPointsSet counts, and each
''' Create method has a matching Can property. Initialize, ResetCache and Shutdown manage its
''' lifetime.
''' </summary>
Public Interface IRulerDataService

    Enum DimensionArrowType
        Horizontal
        Vertical
        Diagonal
    End Enum

    Sub Shutdown()
    Sub ResetCache()
    Sub Initialize()

    Sub MouseUp(ByVal x As Single, ByVal y As Single)
    Sub AdaptHandleSize()
    Sub SelectCreatedDimensionShape()
    ReadOnly Property NumberOfPointsSet() As Integer

    Sub CreateDimensionHorizontal()
    ReadOnly Property CanCreateDimensionHorizontal() As Boolean

    Sub CreateDimensionVertical()
    ReadOnly Property CanCreateDimensionVertical() As Boolean

    Sub CreateDimensionDiagonal()
    ReadOnly Property CanCreateDimensionDiagonal() As Boolean

    Sub StartCreatingDimension(ByVal value As DimensionArrowType)
    ReadOnly Property DimensionCreated() As Boolean
End Interface
