' Stand-in for Microsoft.Office.Interop.Visio: the enumerations and values the project uses.

Public Enum VisSectionIndices As Short
    ''' <summary>
    ''' This stub declares only a few members of each Visio enumeration; the interop enumerations
    ''' have many more, such as visSectionParagraph, and those names do not exist here.
    ''' </summary>
    visSectionObject = 1
    visSectionCharacter = 3
    visSectionControls = 9
    visSectionFirstComponent = 10
    visSectionUser = 242
End Enum

Public Enum VisRowIndices As Short
    visRowControl = 0
    visRowXFormOut = 1
End Enum

Public Enum VisCellIndices As Short
    visCtlX = 0
    visCtlY = 1
    visXFormWidth = 2
    visXFormHeight = 3
    visLayerVisible = 4
    visLayerLock = 7
End Enum

Public Enum VisShapeTypes As Short
    visTypePage = 1
    visTypeGroup = 2
    visTypeShape = 3
    visTypeDoc = 6
End Enum

Public Enum VisUniqueIDArgs As Short
    visGetOrMakeGUID = 1
    visDeleteGUID = 2
End Enum

Public Enum VisExistsFlags As Short
    visExistsAnywhere = 0
End Enum

Public Enum VisSelectionTypes
    visSelTypeEmpty = 0
    visSelTypeAll = 1
    visSelTypeByLayer = 3
End Enum

Public Enum VisSelectMode
    visSelModeSkipSuper = &H100
End Enum

Public Enum VisSelectArgs As Short
    visDeselect = 1
    visSelect = 2
End Enum

Public Enum VisCutCopyPasteCodes
    visCopyPasteNoTranslate = &H40
End Enum

Public Enum VisBoundingBoxArgs
    visBBoxUprightWH = 1
    visBBoxDrawingCoords = &H2000
End Enum

Public Enum VisOpenSaveArgs
    visOpenRO = 2
    visOpenDocked = 4
    visOpenDontList = 8
    visOpenMacrosDisabled = 128
End Enum

Public Enum VisMeasurementSystem
    visMSMetric = 1
End Enum

Public Enum VisUnitCodes
    visMillimeters = 70
    visNoCast = 252
End Enum

Public Enum VisRasterExportResolution
    visRasterUseCustomResolution = 3
End Enum

Public Enum VisRasterExportResolutionUnits
    visRasterPixelsPerInch = 0
End Enum

Public Enum VisRasterExportSize
    visRasterFitToCustomSize = 3
End Enum

Public Enum VisRasterExportSizeUnits
    visRasterPixel = 2
End Enum
