''' <summary>
''' Declares dimensioning and ruler operations. The nested enum names three functionalities (free
''' dimensioning, dimensioning of objects, ruler), which are requested through RequestFunctionality
''' and read back through RequestedFunctionality. Switch methods toggle modes, DrawOrRemove methods
''' add or remove horizontal and vertical dimensions, and the Preview methods work with
''' DeletePreview. The IsPossible, IsDimensioned and selection properties report what the current
''' state allows. Initialize, OnNavigateFrom and Shutdown bracket its use, and the font-size methods
''' have matching Possible flags.
''' </summary>
Public Interface IDimensionDataService

    Enum DimensionRulerFunctionality
        DimensionFree
        DimensionObjects
        Ruler
    End Enum

    Sub SwitchPermanentMeasureMode(ByVal state As Boolean)
    Sub SwitchCreateMeasureShapesInteractively(ByVal state As Boolean)
    Sub SwitchCreateDimensionOfSelectionMode(ByVal state As Boolean)

    Sub DrawOrRemoveDimensionHorizontally(ByVal draw As Boolean)
    Sub DrawOrRemoveDimensionVertically(ByVal draw As Boolean)

    Sub PreviewDimension()
    Sub PreviewDimensionHorizontally()
    Sub PreviewDimensionVertically()

    Sub DeletePreview()

    ReadOnly Property IsDimensionedHorizontally() As Boolean
    ReadOnly Property IsDimensionedVertically() As Boolean

    ReadOnly Property IsPossibleDimensionHorizontally() As Boolean
    ReadOnly Property IsPossibleDimensionVertically() As Boolean

    ReadOnly Property SelectionCanBeUsedToDimension() As Boolean
    ReadOnly Property DimensionShapeSelected() As Boolean

    Sub OnNavigateFrom()
    Sub Initialize()
    Sub Shutdown()
    Sub IncreaseFontSize()
    Sub DecreaseFontSize()

    Sub RequestFunctionality(ByVal value As DimensionRulerFunctionality)
    ReadOnly Property CurrentFontSize As Single
    ReadOnly Property IncreaseFontSizePossible As Boolean
    ReadOnly Property DecreaseFontSizePossible As Boolean
    ReadOnly Property VisioVersionUsed As Integer
    Property LayerStatesOnStart() As List(Of LayerState)
    ReadOnly Property RequestedFunctionality() As DimensionRulerFunctionality
End Interface
