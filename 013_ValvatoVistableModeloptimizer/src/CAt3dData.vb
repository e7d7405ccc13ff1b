' Holds the option state for a conversion library and drives the write of the loaded model to
' disk. The constructor fills parallel type, label and extension tables for input formats, output
' formats, render modes, backgrounds and texture projections, and picks a default row in each by
' index. WriteFile reads the selected output row and pushes the relevant options to the library
' through numbered flag calls. It can move textures into a folder named after the output file, and
' then asks the library to write. For four output types it then rewrites the written file through
' a temp file so that absolute texture paths become relative ones with forward slashes.
Imports System.Text
Imports System.Runtime.InteropServices

''' <summary>
''' Every member is public and mutable, and WriteFile reads the fields at the moment it is called.
''' Callers set options directly and then call WriteFile; a change made after it returns only
''' affects the next call.
''' </summary>
Public Class CAt3dData

    ''' <summary>
    ''' Matches the 80-byte buffers textName, editName and extrude2D_layerName, which are declared
    ''' with upper bound 79 and so hold 80 elements.
    ''' </summary>
    Private Const LEN_LAYER_NAME As Integer = 80
    Private Const MAX_PATH As Integer = 260
    Private Const LEN_XYZ_DELIMITERS As Integer = 40

    ''' <summary>
    ''' A public ASCII encoder for callers. WriteFile does not use it; it encodes the strings it
    ''' sends to the library with Encoding.Default.
    ''' </summary>
    Public AE As New ASCIIEncoding
    Public dllOpen As Integer = 0

    ''' <summary>
    ''' Colour with three Single channels. The constructor sets all three at once, for example New
    ''' RGB(0.58F, 0.68F, 0.85F) gives the same colour that New assigns to backgroundColor field by
    ''' field.
    ''' </summary>
    Public Structure RGB
        Public red As Single
        Public green As Single
        Public blue As Single
        Public Sub New(ByVal red As Single, ByVal green As Single, ByVal blue As Single)
            Me.red = red
            Me.green = green
            Me.blue = blue
        End Sub
    End Structure
    ''' <summary>
    ''' Double-precision point. FLOAT_XYZ below is its Single counterpart, and Data_3D carries both
    ''' an XYZ and a FLOAT_XYZ array for each of its three point sets.
    ''' </summary>
    Public Structure XYZ
        Public x As Double
        Public y As Double
        Public z As Double
    End Structure
    ''' <summary>
    ''' Pairs a double-precision position with Single texture coordinates in one record, used by
    ''' Data_3D.xyz_uv alongside its own count xyz_uvCount.
    ''' </summary>
    Public Structure XYZ_UV
        Public x As Double
        Public y As Double
        Public z As Double
        Public u As Single
        Public v As Single
    End Structure
    Public Structure FLOAT_XYZ
        Public x As Single
        Public y As Single
        Public z As Single
    End Structure
    Public Structure FLOAT_XYZ_UV
        Public x As Single
        Public y As Single
        Public z As Single
        Public u As Single
        Public v As Single
    End Structure
    Public Structure UV
        Public u As Single
        Public v As Single
    End Structure
    ''' <summary>
    ''' Per-triangle texture coordinates, with suffixes 0, 1 and 2 naming the three corners in
    ''' order. VNORMAL_TRI and VCOLOR_TRI follow the same corner numbering for normals and RGBA
    ''' colours.
    ''' </summary>
    Public Structure UV_TRI
        Public u0 As Single
        Public v0 As Single
        Public u1 As Single
        Public v1 As Single
        Public u2 As Single
        Public v2 As Single
    End Structure
    Public Structure VNORMAL
        Public x As Single
        Public y As Single
        Public z As Single
    End Structure
    Public Structure VNORMAL_TRI
        Public x0 As Single
        Public y0 As Single
        Public z0 As Single
        Public x1 As Single
        Public y1 As Single
        Public z1 As Single
        Public x2 As Single
        Public y2 As Single
        Public z2 As Single
    End Structure
    Public Structure VCOLOR
        Public red As Single
        Public green As Single
        Public blue As Single
        Public alpha As Single
    End Structure
    Public Structure VCOLOR_TRI
        Public red0 As Single
        Public green0 As Single
        Public blue0 As Single
        Public alpha0 As Single
        Public red1 As Single
        Public green1 As Single
        Public blue1 As Single
        Public alpha1 As Single
        Public red2 As Single
        Public green2 As Single
        Public blue2 As Single
        Public alpha2 As Single
    End Structure
    ''' <summary>
    ''' Three Integer indices. Data_3D reuses this one type for xyzIndex, uvIndex, vnormIndex and
    ''' vcolorIndex, so a triangle's point indices and its attribute indices have the same shape.
    ''' </summary>
    Public Structure TRIANGLE
        Public p0 As Integer
        Public p1 As Integer
        Public p2 As Integer
    End Structure
    ''' <summary>
    ''' Two Integer indices. Data_3D stores these in edge2D, counted by ECount2D.
    ''' </summary>
    Public Structure EDGE
        Public p0 As Integer
        Public p1 As Integer
    End Structure


    ''' <summary>
    ''' One layer record with three independent geometry groups: a triangle mesh (PCount3D, TCount,
    ''' xyz3D, xyzIndex), 2D lines (PCount2D, ECount2D, xyz2D, edge2D) and a point cloud
    ''' (PCountCloud, xyzCloud). Texture coordinates, normals and colours can be held per triangle
    ''' (the _tri arrays) or as separate lists with their own counts and index arrays. Material
    ''' values follow. Counts are plain fields kept apart from the arrays, so they must be updated
    ''' whenever an array is resized.
    ''' </summary>
    Public Structure Data_3D
        Public name As String
        Public parentName As String
        Public pivotPoint As XYZ
        Public PCount3D As Integer
        Public TCount As Integer
        Public xyz3D() As XYZ
        Public xyzFloat3D() As FLOAT_XYZ
        Public xyzIndex() As TRIANGLE
        Public uv_tri() As UV_TRI
        Public vnorm_tri() As VNORMAL_TRI
        Public vcolor_tri() As VCOLOR_TRI
        Public rgb() As RGB
        Public uvCount As Integer
        Public vnormCount As Integer
        Public vcolorCount As Integer
        Public xyz_uvCount As Integer
        ''' <summary>
        ''' Integer flag rather than Boolean, like every on/off value in this class.
        ''' </summary>
        Public uvPresentFlag As Integer
        Public uv() As UV
        Public vnorm() As VNORMAL
        Public vcolor() As VCOLOR
        Public xyz_uv() As XYZ_UV
        Public xyzFloat_uv() As FLOAT_XYZ_UV
        Public uvIndex() As TRIANGLE
        Public vnormIndex() As TRIANGLE
        Public vcolorIndex() As TRIANGLE
        Public PCount2D As Integer
        Public ECount2D As Integer
        Public xyz2D() As XYZ
        Public xyzFloat2D() As FLOAT_XYZ
        Public edge2D() As EDGE
        Public PCountCloud As Integer
        Public xyzCloud() As XYZ
        Public xyzFloatCloud() As FLOAT_XYZ
        Public dxfColor As Integer
        Public doubleSided As Integer
        Public rwxGeometrySampling As Integer
        Public rwxLightSampling As Integer
        Public rwxTextureModes As Integer
        Public rwxTag As Integer
        ''' <summary>
        ''' Each material channel comes both as a single Single value (ambient1, diffuse1 and so on)
        ''' and as an RGB. The class-level use*1Flag and default* fields mirror the same channel
        ''' names.
        ''' </summary>
        Public ambient1 As Single
        Public ambientRGB As RGB
        Public colorRGB As RGB
        Public diffuse1 As Single
        Public diffuseRGB As RGB
        Public reflection1 As Single
        Public reflectionRGB As RGB
        Public specular1 As Single
        Public specularRGB As RGB
        Public emissiveRGB As RGB
        Public roughness As Single
        Public shininess As Single
        Public transparency1 As Single
        Public transparencyRGB As RGB
        Public indexRefraction As Single
        Public creaseAngle As Single
        Public texturePathName As String
        Public maskPathName As String
    End Structure
    ''' <summary>
    ''' Axis-aligned bounds as min/max pairs per axis, held in objectMinMax next to objectCenter.
    ''' </summary>
    Public Structure Object_MinMax
        Public minX As Double
        Public maxX As Double
        Public minY As Double
        Public maxY As Double
        Public minZ As Double
        Public maxZ As Double
    End Structure
    ''' <summary>
    ''' Options and derived sizes for turning a mesh into a landscape grid. The constructor sets
    ''' only xSpacing and ySpacing to 10 and baseThickness to 1; every other member starts at zero.
    ''' </summary>
    Public Structure Mesh_To_Landscape
        Public stretchXFlag As Integer
        Public stretchYFlag As Integer
        Public convertFlag As Integer
        Public addCloudFlag As Integer
        Public dropFacesFlag As Integer
        Public addBaseFlag As Integer
        Public addUVFlag As Integer
        Public writeXYZFlag As Integer
        Public minX As Double
        Public maxX As Double
        Public sizeX As Double
        Public minY As Double
        Public maxY As Double
        Public sizeY As Double
        Public minZ As Double
        Public maxZ As Double
        Public sizeZ As Double
        Public xSpacing As Double
        Public ySpacing As Double
        Public xCount As Integer
        Public yCount As Integer
        Public vertCount As Integer
        Public edgeCount As Integer
        Public triangleCount As Integer
        Public newSizeX As Double
        Public newSizeY As Double
        Public lastXSpacing As Double
        Public lastYSpacing As Double
        Public dropElevation As Double
        Public baseThickness As Double
    End Structure


    Public dataCount As Integer = 0
    ''' <summary>
    ''' Starts as Nothing, with dataCount at 0.
    ''' </summary>
    Private dataList() As Data_3D = Nothing

    ''' <summary>
    ''' WriteFile returns at once, writing nothing, while this is 0.
    ''' </summary>
    Public fileLoaded As Integer = 0
    ''' <summary>
    ''' When this is Nothing or empty at write time, WriteFile replaces it with "noname.lwo" and
    ''' also uses it as outName if outName is empty.
    ''' </summary>
    Public inName As String = Nothing
    Public outName As String = Nothing
    ''' <summary>
    ''' Both start at the DXF types. writeType is changed only by WriteFile, and only when outIndex
    ''' is not 7.
    ''' </summary>
    Private readType As At3dPrototypes.At3d_InType = At3dPrototypes.At3d_InType.INTYPE_DXF
    Private writeType As At3dPrototypes.At3d_OutType = At3dPrototypes.At3d_OutType.OUTTYPE_DXF
    Public alignName As String = Nothing
    Public alignNextLayer As Integer = 0

    Public fontPath As String = Nothing
    Public dxfFontName As String = "Arial"
    Public vrmlSerifFontName As String = "Times New Roman"
    Public vrmlSansFontName As String = "Microsoft Sans Serif"
    Public vrmlTypewriterFontName As String = "Courier New"
    Public textText As String = "Test"
    Public textFaceName As String = "Arial"
    Public textLayersFlag As Integer = 0
    Public textStencilFlag As Integer = 0
    Public textPlusCoreFlag As Integer = 0
    Public textReduceFlag As Integer = 1
    Public textJoinFlag As Integer = 1
    Public textFaceFlag As Integer = 1
    Public textExtrudeFlag As Integer = 1
    Public textBoldFlag As Integer = 0
    Public textItalicFlag As Integer = 0
    Public textPoints As Integer = 3
    Public textHeight As Double = 1.0
    Public textDepth As Double = 0.1
    Public textBorder As Double = 0.25
    Public vrmlTextFlag As Integer = 0

    ''' <summary>
    ''' The *Flag fields hold 0 or 1 by default. The ones WriteFile forwards go to At3d_WriteFlag as
    ''' Integer values exactly as stored, so any nonzero value reaches the library unchanged.
    ''' </summary>
    Public avatarFlag As Integer = 0
    Public oneLayerPerFileFlag As Integer = 0
    Public multiMaterialFlag As Integer = 0
    Public quadFlag As Integer = 0
    Public uvFlag As Integer = 0
    Public vnormFlag As Integer = 0
    Public vcolorFlag As Integer = 0

    Public savePointCloudFlag As Integer = 0
    Public save2DFlag As Integer = 0
    Public autoDivideLayersFlag As Integer = 0
    Public noIndentFlag As Integer = 0
    Public textAsTextFlag As Integer = 0
    Public bufferReadFlag As Integer = 0
    ''' <summary>
    ''' WriteFile sets this to 0 on the early return, right after the loaded check, and again at the
    ''' end.
    ''' </summary>
    Public bufferWriteFlag As Integer = 0
    Public transferFromTypeFlag As Integer = 0
    Public vertexFloatTransferFlag As Integer = 0
    Public removeVerticesFlag As Integer = 1
    Public removeFacesFlag As Integer = 1
    Public useDxfTextFlag As Integer = 0

    Public outType3dmf As Integer = 0
    Public pixelFlag3dmf As Integer = 0
    Public showReadMessagesFlag As Integer = 0
    Public showSaveMessagesFlag As Integer = 0
    Public triQuadNormalAngle As Double = 5.0
    Public triQuadEdgeAngle As Double = 130.0
    Public useOglFlag As Integer = 1
    Public twoSidedLightingFlag As Integer = 1
    Public cullBackFacesFlag As Integer = 0
    Public displayTexturesFlag As Integer = 1
    Public defaultTextureFlag As Integer = 0
    Public oglReplaceFlag As Integer = 0
    Public useWhiteBaseFlag As Integer = 1
    Public textureSearchFlag As Integer = 0
    Public textureNameMatchFlag As Integer = 1
    ''' <summary>
    ''' When nonzero, WriteFile prepares a "-maps" folder beside the output file and calls
    ''' At3d_Relocate_Textures before the main write.
    ''' </summary>
    Public relocateTexturesFlag As Integer = 0
    Public saveTexturePathFlag As Integer = 1
    Public partialTexturePathFlag As Integer = 0

    Public cameraXViewPoint As Double = 0
    Public cameraYViewPoint As Double = 0
    Public cameraZViewPoint As Double = 0
    Public cameraRotateSpeed As Integer = 1
    Public cameraXAngle As Double = 0
    Public cameraYAngle As Double = 0
    Public cameraZAngle As Double = 0
    Public cameraStepAngle As Double = 5.0
    Public cameraInitialDistance As Double = 0
    Public cameraDistance As Double = 0
    Public cameraZoomSpeed As Integer = 5
    Public cameraFieldOfView As Double = 30.0
    Public cameraStepFOV As Double = 1.0
    Public cameraXPan As Integer = 0
    Public cameraZPan As Integer = 0
    Public cameraStepPan As Integer = 1

    Public objectMinMax As Object_MinMax
    Public objectCenter As XYZ
    Public objectEdit As XYZ
    Public originRotateFlag As Integer = 0
    Public drawObjectAxesFlag As Integer = 0

    ''' <summary>
    ''' Default material values start at zero or at zeroed RGB values, because no initializer or
    ''' constructor line sets them.
    ''' </summary>
    Public defaultAmbient1 As Single
    Public defaultAmbientRGB As RGB
    Public defaultColorRGB As RGB
    Public defaultDiffuse1 As Single
    Public defaultDiffuseRGB As RGB
    Public defaultSpecular1 As Single
    Public defaultSpecularRGB As RGB
    Public defaultEmissiveRGB As RGB
    Public defaultRoughness As Single
    Public defaultShininess As Single
    Public defaultTransparency1 As Single
    Public defaultTransparencyRGB As RGB
    Public defaultIndexOfRefraction As Single
    Public defaultCreaseAngle As Single
    Public defaultDxfColor As Integer
    Public defaultDoubleSided As Integer
    Public defaultRwxGeometrySampling As Integer
    Public defaultRwxLightSampling As Integer
    Public defaultRwxTextureModes As Integer
    Public defaultRwxClumpTag As Integer
    Public defaultRwxFaceTag As Integer

    ''' <summary>
    ''' The input tables have room for 48 rows (upper bound 47), but New fills 41 of them. inCount
    ''' is the number of valid rows, and rows from inCount on stay Nothing or 0.
    ''' </summary>
    Public inCount As Integer
    Public inIndex As Integer
    Public inType(47) As Integer
    Public inLabel(47) As String
    Public inExt(47) As String

    ''' <summary>
    ''' Output tables have 45 slots; New fills indices 0 to 43 and sets outCount to 44, leaving slot
    ''' 44 empty.
    ''' </summary>
    Public outCount As Integer
    Public outIndex As Integer
    Public outType(44) As Integer
    Public outLabel(44) As String
    Public outExt(44) As String

    Public oglRenderCount As Integer
    Public oglRenderIndex As Integer
    ''' <summary>
    ''' Ten slots, all ten filled by New. The stored type codes do not follow slot order, so an
    ''' index must be mapped through oglRenderType, not used as the code.
    ''' </summary>
    Public oglRenderType(9) As Integer
    Public oglRenderLabel(9) As String

    Public backgroundCount As Integer
    ''' <summary>
    ''' The initializer and New both set this to 3, which selects the row whose type is
    ''' BACKGROUNDTYPE_OPENGL.
    ''' </summary>
    Public backgroundIndex As Integer = 3
    Public backgroundType(4) As Integer
    Public backgroundLabel(4) As String
    Public backgroundColor As RGB

    Public textureTypeCount As Integer
    Public textureTypeIndex As Integer = 0
    Public textureType(2) As Integer
    Public textureTypeLabel(2) As String
    ''' <summary>
    ''' Two-element arrays (upper bound 1). New sets textureScale to 1.0 on both elements, while
    ''' textureCenter, textureTranslation and textureRotation stay 0.
    ''' </summary>
    Public textureCenter(1) As Single
    Public textureRotation As Single
    Public textureScale(1) As Single
    Public textureTranslation(1) As Single

    Public useFilmstripFlag As Integer = 0
    Public filmstripTimerFlag As Integer = 0

    Public useAmbient1Flag As Integer = 0
    Public useDiffuse1Flag As Integer = 0
    Public useReflection1Flag As Integer = 0
    Public useSpecular1Flag As Integer = 0
    Public useTransparency1Flag As Integer = 0

    Public demBitsPerPixel As Integer = 8
    Public demColumns As Integer = 0
    Public demRows As Integer = 0
    Public demXSpacing As Double = 0
    Public demYSpacing As Double = 0
    Public demMinHeight As Double = 0
    Public demMaxHeight As Double = 0
    Public demXOffset As Integer = 0
    Public demYOffset As Integer = 0
    Public demSeaLevelFlag As Integer = 0
    Public demBelowFactor As Single = 10.0
    Public demAboveFactor As Single = 10.0

    Public extrudeModeFlag As Integer = 0

    Public bevelSetsFlag As Integer = 0
    ''' <summary>
    ''' 80-byte name buffers (indices 0 to 79), the same length as LEN_LAYER_NAME.
    ''' </summary>
    Public textName(79) As Byte
    Public textNextLayer As Integer = 0
    Public editName(79) As Byte
    Public editNextLayer As Integer = 0
    Public editMoveVertexX As Double = 0.0
    Public editMoveVertexY As Double = 0.0
    Public editMoveVertexZ As Double = 0.0
    Public editMoveVertexStep As Double = 1.0
    Public editRotateXAngle As Double = 0.0
    Public editRotateYAngle As Double = 0.0
    Public editRotateZAngle As Double = 0.0
    Public editRotateStepAngle As Double = 5.0
    Public editScaleXFactor As Double = 1.0
    Public editScaleYFactor As Double = 1.0
    Public editScaleZFactor As Double = 1.0
    Public editScaleStepFactor As Double = 0.1
    Public editGridSize As Double = 0.01
    Public editSnapKeepRelativeFlag As Integer = 1
    Public upperBevelsCount As Integer = 0
    Public lowerBevelsCount As Integer = 0
    ''' <summary>
    ''' Used as an upper bound, so each bevel array has 21 elements (0 to 20). upperBevelsCount and
    ''' lowerBevelsCount say how many of them are in use.
    ''' </summary>
    Private Const BEVELS_ARRAY_TOTAL As Integer = 20
    Public upperBevelsWidth(BEVELS_ARRAY_TOTAL) As Double
    Public upperBevelsHeight(BEVELS_ARRAY_TOTAL) As Double
    Public lowerBevelsWidth(BEVELS_ARRAY_TOTAL) As Double
    Public lowerBevelsHeight(BEVELS_ARRAY_TOTAL) As Double
    Public meshToLandscape As Mesh_To_Landscape

    Public extrude2D_open As Integer = 0
    Public extrude2D_typeFlag As Integer = 0
    ''' <summary>
    ''' Six Double values, indices 0 to 5.
    ''' </summary>
    Public extrude2D_minMax(5) As Double
    Public extrude2D_xRotation As Double = 0.0
    Public extrude2D_yRotation As Double = 0.0
    Public extrude2D_zRotation As Double = 0.0
    Public extrude2D_thickness As Double = 0.0
    Public extrude2D_adjustLocation As Double = 0.0
    Public extrude2D_stepAngle As Double = 5.0
    Public extrude2D_layerPtr As Integer = 0
    Public extrude2D_layerName(79) As Byte

    Public vrmlByChiefArchitectFlag As Integer = 0

    Public kerkytheaUseRadianceFlag As Integer = 1
    Public kerkytheaRadianceEmitterFlag As Integer = 0
    Public kerkytheaUsePngAlphaMasksFlag As Integer = 0
    Public kerkytheaDirectionalAsSpotFlag As Integer = 1
    Public kerkytheaPointAsSpotFlag As Integer = 0
    Public kerkytheaPointUpFlag As Integer = 0
    Public kerkytheaDirectionalAttenuationFlag As Integer = 1
    Public kerkytheaPointAttenuationFlag As Integer = 1
    Public kerkytheaSpotAttenuationFlag As Integer = 1
    Public kerkytheaSpotReplaceFlag As Integer = 0
    Public kerkytheaSpotUseHotFractionFlag As Integer = 1
    Public kerkytheaDirectionalShadowFlag As Integer = 1
    Public kerkytheaDirectionalSoftShadowFlag As Integer = 1
    Public kerkytheaDirectionalGlobalPhotonsFlag As Integer = 1
    Public kerkytheaDirectionalCausticPhotonsFlag As Integer = 1
    Public kerkytheaDirectionalNegativeFlag As Integer = 0
    Public kerkytheaPointShadowFlag As Integer = 1
    Public kerkytheaPointSoftShadowFlag As Integer = 1
    Public kerkytheaPointGlobalPhotonsFlag As Integer = 1
    Public kerkytheaPointCausticPhotonsFlag As Integer = 1
    Public kerkytheaPointNegativeFlag As Integer = 0
    Public kerkytheaSpotShadowFlag As Integer = 1
    Public kerkytheaSpotSoftShadowFlag As Integer = 1
    Public kerkytheaSpotGlobalPhotonsFlag As Integer = 1
    Public kerkytheaSpotCausticPhotonsFlag As Integer = 1
    Public kerkytheaSpotNegativeFlag As Integer = 0
    Public kerkytheaDirectionalMultiplier As Single = 1.0
    Public kerkytheaPointMultiplier As Single = 1.0
    Public kerkytheaSpotMultiplier As Single = 1.0
    Public kerkytheaDirectionalFallOff As Single = 140.0
    Public kerkytheaPointFallOff As Single = 120.0
    Public kerkytheaSpotFallOff As Single = 130.0
    Public kerkytheaDirectionalHotSpot As Single = 80.0
    Public kerkytheaPointHotSpot As Single = 30.0
    Public kerkytheaSpotHotSpot As Single = 60.0
    Public kerkytheaSpotHotFraction As Single = 0.5
    Public kerkytheaDirectionalRadius As Single = 0.2
    Public kerkytheaPointRadius As Single = 0.2
    Public kerkytheaSpotRadius As Single = 0.2

    ''' <summary>
    ''' Comma, space and semicolon by default. LEN_XYZ_DELIMITERS is 40.
    ''' </summary>
    Public xyzDelimiters As String = ", ;"
    Public xyzSkipDlgFlag As Integer = 0
    Public xyzScanFlag As Integer = 0
    Public xyzBinaryFileFlag As Integer = 0
    Public xyzMotorolaFlag As Integer = 0
    Public xyzDoubleFlag As Integer = 0
    Public xyzRows As Integer = 0
    Public xyzColumns As Integer = 0
    Public xyzByColumnFlag As Integer = 0
    Public xyzClipFlag As Integer = 0
    Public xyzFromRow As Integer = 0
    Public xyzToRow As Integer = 0
    Public xyzFromColumn As Integer = 0
    Public xyzToColumn As Integer = 0
    Public xyzAxisFlag As Integer = 0
    Public xyzSaveDxfFlag As Integer = 0
    Public xyzDxfReleaseFlag As Integer = 2
    Public xyzNoDataFlag As Integer = 0
    ''' <summary>
    ''' The no-data sentinel, compared as a Double, and its replacement value default to -9999.0 and
    ''' 0.0.
    ''' </summary>
    Public xyzNoDataValue As Double = -9999.0
    Public xyzNoDataReplaceFlag As Integer = 0
    Public xyzNoDataReplaceValue As Double = 0.0
    Public xyzScaleZFlag As Integer = 0
    Public xyzScaleFactorZ As Double = 1.0
    Public xyzHasIdFlag As Integer = 0
    Public xyzUseIdFlag As Integer = 0

    Public stageImageName As String = Nothing
    Public stageUseFlag As Integer = 0
    Public stageOriginFlag As Integer = 0
    Public stageSquaresFlag As Integer = 0
    Public stageImageFlag As Integer = 0
    Public stageSpacing As Double = 1.0
    Public stageWidth As Double = 20.0
    Public stageDepth As Double = 20.0
    Public stageOriginX As Double = 0.0
    Public stageOriginY As Double = 0.0

    Public reducePolygonsName As String = Nothing
    Public reducePolygonsNextLayer As Integer = 0
    Public reducePolygonsVertices0 As Integer = 0
    Public reducePolygonsVertices1 As Integer = 0
    Public reducePolygonsTriangles0 As Integer = 0
    Public reducePolygonsTriangles1 As Integer = 0
    Public reducePolygonsStep As Integer = 100

    Public backgroundImageName As String = Nothing
    Public backgroundImageUseFlag As Integer = 0

    Public bitmapTo3D_SkipDlg_Flag As Integer = 0
    Public bitmapTo3D_Decode0_Flag As Integer = 0
    Public bitmapTo3D_SaveOutlines_Flag As Integer = 0
    Public bitmapTo3D_AddFaces_Flag As Integer = 1
    Public bitmapTo3D_Extrude_Flag As Integer = 1
    Public bitmapTo3D_ExtrudeHeight As Double = 10.0
    Public bitmapToDem_SkipDlg_Flag As Integer = 0
    Public bitmapToDem_SeaLevel_Flag As Integer = 0
    Public bitmapToDem_BelowMultiplier As Double = 1.0
    Public bitmapToDem_AboveMultiplier As Double = 10.0
    Public bitmapToDem_MinHeight As Double = 0.0
    Public bitmapToDem_XY_Spacing As Double = 30.0

    Public modoCameraSunlightFlag As Integer = 1
    Public modoHierarchyFlag As Integer = 0
    Public modoWithJointsFlag As Integer = 0

    ''' <summary>
    ''' Passes a Double percentage to handlers.
    ''' </summary>
    Event StreamRead(ByVal percentage As Double)


    ''' <summary>
    ''' Fills each selection table by advancing one shared counter, item. Its final value becomes
    ''' the table's count, so a row added or removed anywhere in a block shifts every later index,
    ''' including the default index set at the block's end.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        Dim item As Integer = 0
        inType(item) = At3dPrototypes.At3d_InType.INTYPE_3DMETAFILE
        inLabel(item) = "3D Metafile"
        ' Extension strings separate several patterns with ";", each pattern after the first
        ' carrying its own "*".
        inExt(item) = ".3dm;*.3dmf"
        item += 1
        inType(item) = At3dPrototypes.At3d_InType.INTYPE_3DSTUDIO
        inLabel(item) = "3D Studio"
        inExt(item) = ".3ds;*.asc;*.prj"
        item += 1
        inType(item) = At3dPrototypes.At3d_InType.INTYPE_ARCINFO_ASCII_GRID
        inLabel(item) = "ArcInfo ASCII Grid"
        inExt(item) = ".asc"
        item += 1
        inType(item) = At3dPrototypes.At3d_InType.INTYPE_ASCII_DEM
        inLabel(item) = "ASCII DEM"
        inExt(item) = ".txt"
        item += 1
        inType(item) = At3dPrototypes.At3d_InType.INTYPE_BINARY_DEM
        inLabel(item) = "Binary DEM"
        inExt(item) = ".bin"
        item += 1
        inType(item) = At3dPrototypes.At3d_InType.INTYPE_BITMAP_TO_3D
        inLabel(item) = "Bitmap To 3D"
        inExt(item) = ".bmp;*.gif;*.iff;*.jpg;*.png;*.tga;*.tif"
        item += 1
        inType(item) = At3dPrototypes.At3d_InType.INTYPE_BITMAP_TO_DEM
        inLabel(item) = "Bitmap To DEM"
        inExt(item) = ".bmp;*.gif;*.iff;*.jpg;*.png;*.tga;*.tif"
        item += 1
        inType(item) = At3dPrototypes.At3d_InType.INTYPE_CABLEMOD
        inLabel(item) = "CableMod"
        inExt(item) = ".xml"
        item += 1
        inType(item) = At3dPrototypes.At3d_InType.INTYPE_CDED
        inLabel(item) = "CDED"
        inExt(item) = ".dem"
        item += 1
        inType(item) = At3dPrototypes.At3d_InType.INTYPE_DXF
        inLabel(item) = "DXF"
        inExt(item) = ".dxf"
        item += 1
        inType(item) = At3dPrototypes.At3d_InType.INTYPE_DXF_POINT_CLOUD
        inLabel(item) = "_DXF Point Cloud"
        inExt(item) = ".dxf"
        item += 1
        inType(item) = At3dPrototypes.At3d_InType.INTYPE_IFF_TO_3D
        inLabel(item) = "IFF To 3D"
        inExt(item) = ".iff"
        item += 1
        inType(item) = At3dPrototypes.At3d_InType.INTYPE_IFF_TO_DEM
        inLabel(item) = "IFF To DEM"
        inExt(item) = ".iff"
        item += 1
        inType(item) = At3dPrototypes.At3d_InType.INTYPE_IMAGINE
        inLabel(item) = "Imagine"
        inExt(item) = ".iob"
        item += 1
        inType(item) = At3dPrototypes.At3d_InType.INTYPE_LIGHTSCAPE
        inLabel(item) = "Lightscape"
        inExt(item) = ".lp"
        item += 1
        inType(item) = At3dPrototypes.At3d_InType.INTYPE_LIGHTWAVE
        inLabel(item) = "LightWave"
        inExt(item) = ".lwo"
        item += 1
        inType(item) = At3dPrototypes.At3d_InType.INTYPE_MAYA
        inLabel(item) = "Maya RTG"
        inExt(item) = ".rtg"
        item += 1
        inType(item) = At3dPrototypes.At3d_InType.INTYPE_MAXNC_DIGITAL_PROBE
        inLabel(item) = "MaxNC Digital Probe"
        inExt(item) = ".txt"
        item += 1
        inType(item) = At3dPrototypes.At3d_InType.INTYPE_MICRODEM
        inLabel(item) = "MicroDEM"
        inExt(item) = ".dem"
        item += 1
        inType(item) = At3dPrototypes.At3d_InType.INTYPE_MODO
        inLabel(item) = "modo"
        inExt(item) = ".lxo"
        item += 1
        inType(item) = At3dPrototypes.At3d_InType.INTYPE_NASTRAN
        inLabel(item) = "NASTRAN"
        inExt(item) = ".bdf"
        item += 1
        inType(item) = At3dPrototypes.At3d_InType.INTYPE_REALIMATION
        inLabel(item) = "RealiMation"
        inExt(item) = ".rbs"
        item += 1
        inType(item) = At3dPrototypes.At3d_InType.INTYPE_RENDERWARE
        inLabel(item) = "RenderWare"
        inExt(item) = ".rwx"
        item += 1
        ' This row stores the plain number 44 instead of an At3d_InType member. The table is
        ' Integer, so any value is accepted.
        inType(item) = 44
        inLabel(item) = "Satellite Tool Kit"
        inExt(item) = ".mdl"
        item += 1
        inType(item) = At3dPrototypes.At3d_InType.INTYPE_SCENERY_ANIMATOR
        inLabel(item) = "Scenery Animator"
        inExt(item) = ".land"
        item += 1
        inType(item) = At3dPrototypes.At3d_InType.INTYPE_SCULPT
        inLabel(item) = "Sculpt"
        inExt(item) = ".scene"
        item += 1
        inType(item) = At3dPrototypes.At3d_InType.INTYPE_SHOPBOT_DIGITAL_PROBE
        inLabel(item) = "ShopBot Digital Probe"
        inExt(item) = ".sbp"
        item += 1
        inType(item) = At3dPrototypes.At3d_InType.INTYPE_STL
        inLabel(item) = "StereoLithography"
        inExt(item) = ".stl"
        item += 1
        inType(item) = At3dPrototypes.At3d_InType.INTYPE_TECPLOT
        inLabel(item) = "Techplot"
        inExt(item) = ".dat"
        item += 1
        inType(item) = At3dPrototypes.At3d_InType.INTYPE_TRUESPACE
        inLabel(item) = "trueSpace"
        inExt(item) = ".cob;*.coa"
        item += 1
        inType(item) = At3dPrototypes.At3d_InType.INTYPE_USGS_GTOPO30_SRTM30
        inLabel(item) = "USGS GTOPO30/SRTM30"
        inExt(item) = ".dem"
        item += 1
        inType(item) = At3dPrototypes.At3d_InType.INTYPE_USGS_DEM
        inLabel(item) = "USGS 1 degree DEM"
        inExt(item) = ".dem"
        item += 1
        inType(item) = At3dPrototypes.At3d_InType.INTYPE_USGS_SDTS
        inLabel(item) = "USGS SDTS"
        ' Unlike the other rows, this one holds a whole file name rather than an extension.
        inExt(item) = "catd.ddf"
        item += 1
        inType(item) = At3dPrototypes.At3d_InType.INTYPE_USGS_SRTM1_SRTM3
        inLabel(item) = "USGS SRTM-1/SRTM-3"
        inExt(item) = "*.hgt"
        item += 1
        inType(item) = At3dPrototypes.At3d_InType.INTYPE_VIDEOSCAPE
        inLabel(item) = "VideoScape"
        inExt(item) = ".geo"
        item += 1
        inType(item) = At3dPrototypes.At3d_InType.INTYPE_VISTAPRO
        inLabel(item) = "VistaPro"
        inExt(item) = ".dem"
        item += 1
        inType(item) = At3dPrototypes.At3d_InType.INTYPE_VRML
        inLabel(item) = "VRML"
        inExt(item) = ".wrl"
        item += 1
        inType(item) = At3dPrototypes.At3d_InType.INTYPE_WAVEFRONT
        inLabel(item) = "Wavefront"
        inExt(item) = ".obj"
        item += 1
        inType(item) = At3dPrototypes.At3d_InType.INTYPE_XGL_ZGL
        inLabel(item) = "XGL, ZGL"
        inExt(item) = ".xgl;*.zgl"
        item += 1
        inType(item) = At3dPrototypes.At3d_InType.INTYPE_XYZ
        inLabel(item) = "XYZ"
        inExt(item) = ".xyz"
        item += 1
        inType(item) = At3dPrototypes.At3d_InType.INTYPE_XYZ_POINT_CLOUD
        inLabel(item) = "XYZ (No Mesh)"
        inExt(item) = ".xyz"
        item += 1
        ' After the last row item is 41, so inCount is 41. inIndex 15 picks the row with the
        ' ".lwo" extension, the same extension as WriteFile's "noname.lwo" fallback.
        inCount = item
        inIndex = 15

        item = 0
        outType(item) = At3dPrototypes.At3d_OutType.OUTTYPE_3DMETAFILE_ASCII
        outLabel(item) = "3D Metafile (ASCII)"
        outExt(item) = ".3dmf"
        item += 1
        outType(item) = At3dPrototypes.At3d_OutType.OUTTYPE_3DMETAFILE_BINARY
        outLabel(item) = "3D Metafile (Binary)"
        outExt(item) = ".3dmf"
        item += 1
        outType(item) = At3dPrototypes.At3d_OutType.OUTTYPE_3DS_ASCII
        outLabel(item) = "3D Studio (ASCII)"
        outExt(item) = ".asc"
        item += 1
        outType(item) = At3dPrototypes.At3d_OutType.OUTTYPE_3DS_BINARY
        outLabel(item) = "3D Studio (Binary)"
        outExt(item) = ".3ds"
        item += 1
        outType(item) = At3dPrototypes.At3d_OutType.OUTTYPE_ARCINFO_ASCII_GRID
        outLabel(item) = "ArcInfo ASCII Grid"
        outExt(item) = ".asc"
        item += 1
        outType(item) = At3dPrototypes.At3d_OutType.OUTTYPE_BINARY_DEM
        outLabel(item) = "Binary DEM"
        outExt(item) = ".bin"
        item += 1
        outType(item) = At3dPrototypes.At3d_OutType.OUTTYPE_BITMAP
        outLabel(item) = "BMP"
        outExt(item) = ".bmp"
        item += 1
        outType(item) = At3dPrototypes.At3d_OutType.OUTTYPE_DEM_CONTOUR_LINES
        outLabel(item) = "DEM Contour Lines"
        outExt(item) = ".dxf"
        item += 1
        outType(item) = At3dPrototypes.At3d_OutType.OUTTYPE_DEM_CONTOUR_MAP
        outLabel(item) = "DEM Contour Map"
        outExt(item) = ".bmp"
        item += 1
        outType(item) = At3dPrototypes.At3d_OutType.OUTTYPE_CABLEMOD
        outLabel(item) = "CableMod"
        outExt(item) = ".xml"
        item += 1
        outType(item) = At3dPrototypes.At3d_OutType.OUTTYPE_COLLADA
        outLabel(item) = "Collada"
        outExt(item) = ".dae"
        item += 1
        outType(item) = At3dPrototypes.At3d_OutType.OUTTYPE_DIRECTX_ASCII
        outLabel(item) = "DirectX (ASCII)"
        outExt(item) = ".x"
        item += 1
        outType(item) = At3dPrototypes.At3d_OutType.OUTTYPE_DIRECTX_BINARY
        outLabel(item) = "DirectX (Binary)"
        outExt(item) = ".x"
        item += 1
        outType(item) = At3dPrototypes.At3d_OutType.OUTTYPE_DXF
        outLabel(item) = "DXF"
        outExt(item) = ".dxf"
        item += 1
        outType(item) = At3dPrototypes.At3d_OutType.OUTTYPE_IMAGINE_ORIGINAL
        outLabel(item) = "Imagine (original)"
        outExt(item) = ".iob"
        item += 1
        outType(item) = At3dPrototypes.At3d_OutType.OUTTYPE_IMAGINE_HUGE_OBJECTS
        outLabel(item) = "Imagine (huge objects)"
        outExt(item) = ".iob"
        item += 1
        outType(item) = At3dPrototypes.At3d_OutType.OUTTYPE_KERKYTHEA
        outLabel(item) = "Kerkythea"
        outExt(item) = ".xml"
        item += 1
        outType(item) = At3dPrototypes.At3d_OutType.OUTTYPE_LIGHTSCAPE
        outLabel(item) = "Lightscape"
        outExt(item) = ".lp"
        item += 1
        outType(item) = At3dPrototypes.At3d_OutType.OUTTYPE_LIGHTWAVE_ORIGINAL
        outLabel(item) = "LightWave (original)"
        outExt(item) = ".lwo"
        item += 1
        outType(item) = At3dPrototypes.At3d_OutType.OUTTYPE_LIGHTWAVE_HUGE_OBJECTS
        outLabel(item) = "LightWave (huge objects)"
        outExt(item) = ".lwo"
        item += 1
        outType(item) = At3dPrototypes.At3d_OutType.OUTTYPE_MAYA_MA
        outLabel(item) = "Maya MA"
        outExt(item) = ".ma"
        item += 1
        outType(item) = At3dPrototypes.At3d_OutType.OUTTYPE_MODO
        outLabel(item) = "modo"
        outExt(item) = ".lxo"
        item += 1
        outType(item) = At3dPrototypes.At3d_OutType.OUTTYPE_IV
        outLabel(item) = "Open Inventor"
        outExt(item) = ".iv"
        item += 1
        outType(item) = At3dPrototypes.At3d_OutType.OUTTYPE_POVRAY
        outLabel(item) = "POVRay"
        outExt(item) = ".pov"
        item += 1
        outType(item) = At3dPrototypes.At3d_OutType.OUTTYPE_REALIMATION
        outLabel(item) = "RealiMation"
        outExt(item) = ".rbs"
        item += 1
        outType(item) = At3dPrototypes.At3d_OutType.OUTTYPE_RENDERWARE
        outLabel(item) = "RenderWare"
        outExt(item) = ".rwx"
        item += 1
        ' Stored as the plain number 40 rather than an At3d_OutType member.
        outType(item) = 40
        outLabel(item) = "Satellite Tool Kit"
        outExt(item) = ".mdl"
        item += 1
        outType(item) = At3dPrototypes.At3d_OutType.OUTTYPE_SCENERY_ANIMATOR
        outLabel(item) = "Scenery Animator"
        outExt(item) = ".land"
        item += 1
        outType(item) = At3dPrototypes.At3d_OutType.OUTTYPE_SCULPT
        outLabel(item) = "Sculpt"
        outExt(item) = ".scene"
        item += 1
        outType(item) = At3dPrototypes.At3d_OutType.OUTTYPE_SOFTIMAGE
        outLabel(item) = "Softimage!XSI (ASCII)"
        outExt(item) = ".xsi"
        item += 1
        outType(item) = At3dPrototypes.At3d_OutType.OUTTYPE_STL_ASCII
        outLabel(item) = "StereoLithography (ASCII)"
        outExt(item) = ".stl"
        item += 1
        outType(item) = At3dPrototypes.At3d_OutType.OUTTYPE_STL_BINARY
        outLabel(item) = "StereoLithography (Binary)"
        outExt(item) = ".stl"
        item += 1
        outType(item) = At3dPrototypes.At3d_OutType.OUTTYPE_TRUESPACE_ASCII
        outLabel(item) = "trueSpace (ASCII)"
        outExt(item) = ".coa"
        item += 1
        outType(item) = At3dPrototypes.At3d_OutType.OUTTYPE_TRUESPACE_BINARY
        outLabel(item) = "trueSpace (Binary)"
        outExt(item) = ".cob"
        item += 1
        outType(item) = At3dPrototypes.At3d_OutType.OUTTYPE_TURBOSILVER
        outLabel(item) = "TurboSilver"
        outExt(item) = ".iob"
        item += 1
        outType(item) = At3dPrototypes.At3d_OutType.OUTTYPE_VIDEOSCAPE
        outLabel(item) = "VideoScape"
        outExt(item) = ".geo"
        item += 1
        outType(item) = At3dPrototypes.At3d_OutType.OUTTYPE_VIEWPOINT_SCENE
        outLabel(item) = "Viewpoint Scene"
        outExt(item) = ".mtx"
        item += 1
        outType(item) = At3dPrototypes.At3d_OutType.OUTTYPE_VISTAPRO
        outLabel(item) = "VistaPro"
        outExt(item) = ".dem"
        item += 1
        outType(item) = At3dPrototypes.At3d_OutType.OUTTYPE_VRML1
        outLabel(item) = "VRML 1"
        outExt(item) = ".wrl"
        item += 1
        outType(item) = At3dPrototypes.At3d_OutType.OUTTYPE_VRML2
        outLabel(item) = "VRML 2"
        outExt(item) = ".wrl"
        item += 1
        outType(item) = At3dPrototypes.At3d_OutType.OUTTYPE_WAVEFRONT
        outLabel(item) = "Wavefront"
        outExt(item) = ".obj"
        item += 1
        outType(item) = At3dPrototypes.At3d_OutType.OUTTYPE_X3D
        outLabel(item) = "X3D"
        outExt(item) = ".x3d"
        item += 1
        outType(item) = At3dPrototypes.At3d_OutType.OUTTYPE_XGL
        outLabel(item) = "XGL"
        outExt(item) = ".xgl"
        item += 1
        outType(item) = At3dPrototypes.At3d_OutType.OUTTYPE_ZGL
        outLabel(item) = "ZGL"
        outExt(item) = ".zgl"
        item += 1
        ' After the last row item is 44. outIndex 19 picks the second of the two rows that use
        ' ".lwo". Index 7 is the "DEM Contour Lines" row, which WriteFile treats specially.
        outCount = item
        outIndex = 19

        item = 0
        ' Slots 0 to 5 have type codes equal to their index. Slots 6 and 7 hold codes 7 and 8,
        ' slot 8 holds code 6, and slot 9 holds code 9, so both shading modes appear before their
        ' "with edge" variants.
        oglRenderType(item) = 0
        oglRenderLabel(item) = "Point cloud"
        item += 1
        oglRenderType(item) = 1
        oglRenderLabel(item) = "Bounding boxes"
        item += 1
        oglRenderType(item) = 2
        oglRenderLabel(item) = "One Color wireframe"
        item += 1
        oglRenderType(item) = 3
        oglRenderLabel(item) = "One Color hidden wireframe"
        item += 1
        oglRenderType(item) = 4
        oglRenderLabel(item) = "Multi color wireframe"
        item += 1
        oglRenderType(item) = 5
        oglRenderLabel(item) = "Multi color hidden wireframe"
        item += 1
        oglRenderType(item) = 7
        oglRenderLabel(item) = "Flat shading"
        item += 1
        oglRenderType(item) = 8
        oglRenderLabel(item) = "Smooth shading"
        item += 1
        oglRenderType(item) = 6
        oglRenderLabel(item) = "Flat shading with edge"
        item += 1
        oglRenderType(item) = 9
        oglRenderLabel(item) = "Smooth shading with edge"
        item += 1
        oglRenderCount = item
        ' Slot 7 maps to type code 8, "Smooth shading", not code 7.
        oglRenderIndex = 7

        item = 0
        backgroundType(item) = At3dPrototypes.At3d_BackgroundType.BACKGROUNDTYPE_DXF_DRAWINGS
        backgroundLabel(item) = "DXF Drawings"
        item += 1
        backgroundType(item) = At3dPrototypes.At3d_BackgroundType.BACKGROUNDTYPE_COLOR_SHADES
        backgroundLabel(item) = "Color Shades"
        item += 1
        backgroundType(item) = At3dPrototypes.At3d_BackgroundType.BACKGROUNDTYPE_GREY_SHADES
        backgroundLabel(item) = "Grey Shades"
        item += 1
        backgroundType(item) = At3dPrototypes.At3d_BackgroundType.BACKGROUNDTYPE_OPENGL
        backgroundLabel(item) = "OpenGL"
        item += 1
        backgroundType(item) = At3dPrototypes.At3d_BackgroundType.BACKGROUNDTYPE_LANDSCAPES
        backgroundLabel(item) = "Landscapes"
        item += 1
        backgroundCount = item
        backgroundIndex = 3
        ' Default background colour, 0.58, 0.68 and 0.85 on a 0 to 1 scale per channel.
        backgroundColor.red = 0.58F
        backgroundColor.green = 0.68F
        backgroundColor.blue = 0.85F

        item = 0
        textureType(item) = 0
        textureTypeLabel(item) = "Planar"
        item += 1
        textureType(item) = 1
        textureTypeLabel(item) = "Cylindrical"
        item += 1
        textureType(item) = 2
        textureTypeLabel(item) = "Spherical"
        item += 1
        textureTypeCount = item
        textureTypeIndex = 0
        ' Scale 1.0 on both axes, so textures start unscaled; the other texture fields keep their
        ' zero defaults.
        textureScale(0) = 1.0
        textureScale(1) = 1.0

        ' Grid spacing of 10 on both axes and a base 1.0 thick at elevation 0. The remaining
        ' Mesh_To_Landscape fields are left at zero.
        meshToLandscape.xSpacing = 10
        meshToLandscape.ySpacing = 10
        meshToLandscape.dropElevation = 0.0
        meshToLandscape.baseThickness = 1.0

    End Sub
    ''' <summary>
    ''' Writes the loaded model in the selected output format. The order is: check that a file is
    ''' loaded, choose writeType, fill in default names, send the option flags, optionally relocate
    ''' textures, call At3d_Write, then post-process certain text formats. The flags are sent before
    ''' At3d_Write because the write reads them.
    ''' </summary>
    Public Sub WriteFile()
        ' Every string sent to the library in this method is encoded with this one encoding.
        Dim textEncoding As Encoding = Encoding.Default
        Dim relative As Double
        Dim writeMetafile As Integer

        ' Nothing is written without a loaded file. The buffer flag is still cleared so the state
        ' matches a normal exit.
        If fileLoaded = 0 Then
            Logger.Instance.Write("WriteFile return (no file loaded)")
            bufferWriteFlag = 0
            Exit Sub
        End If

        bufferWriteFlag = 0

        ' When outIndex is 7, writeType keeps its previous value, which is DXF on the first call.
        ' For example, outIndex 40 gives outType(40), the VRML 2 row.
        If outIndex <> 7 Then
            writeType = outType(outIndex)
        End If

        ' In Visual Basic, comparing a String with = Nothing is also true for "", so an empty
        ' inName gets the fallback too. If both names are unset, outName becomes "noname.lwo".
        If inName = Nothing Then inName = "noname.lwo"
        If String.IsNullOrEmpty(outName) Then outName = inName

        ' Passed to At3d_Write as its third argument and always 1.0 here.
        relative = 1.0

        ' Each option goes to the library under a fixed numeric id. These seven are sent for every
        ' output type.
        At3dPrototypes.At3d_WriteFlag(39, avatarFlag)
        At3dPrototypes.At3d_WriteFlag(180, oneLayerPerFileFlag)
        At3dPrototypes.At3d_WriteFlag(155, multiMaterialFlag)
        At3dPrototypes.At3d_WriteFlag(17, quadFlag)
        At3dPrototypes.At3d_WriteFlag(74, uvFlag)
        At3dPrototypes.At3d_WriteFlag(86, vnormFlag)
        At3dPrototypes.At3d_WriteFlag(149, vcolorFlag)
        ' For Wavefront output, flag 75 is forced to 1. For other types this method does not send
        ' flag 75 at all.
        If writeType = At3dPrototypes.At3d_OutType.OUTTYPE_WAVEFRONT Then
            At3dPrototypes.At3d_WriteFlag(75, 1)
        End If

        ' Flags 80 and 119 are sent only when writeType is one of the two metafile types.
        writeMetafile = 0
        If writeType = At3dPrototypes.At3d_OutType.OUTTYPE_3DMETAFILE_ASCII Then writeMetafile = 1
        If writeType = At3dPrototypes.At3d_OutType.OUTTYPE_3DMETAFILE_BINARY Then writeMetafile = 1
        If writeMetafile = 1 Then
            At3dPrototypes.At3d_WriteFlag(80, outType3dmf)
            At3dPrototypes.At3d_WriteFlag(119, pixelFlag3dmf)
        End If

        ' The three modo-specific fields are forwarded only for that output type.
        If writeType = At3dPrototypes.At3d_OutType.OUTTYPE_MODO Then
            At3dPrototypes.At3d_WriteFlag(248, modoCameraSunlightFlag)
            At3dPrototypes.At3d_WriteFlag(249, modoHierarchyFlag)
            At3dPrototypes.At3d_WriteFlag(250, modoWithJointsFlag)
        End If

        At3dPrototypes.At3d_WriteFlag(117, savePointCloudFlag)
        At3dPrototypes.At3d_WriteFlag(12, save2DFlag)

        ' The folder name is derived from outName. It is created only if it is missing, and it is
        ' removed afterwards only if this call created it and it is still empty.
        If relocateTexturesFlag <> 0 Then
            Dim newDirExists As Boolean = False

            ' Cuts outName at its last dot and appends "-maps\". For example, "C:\out\model.wrl"
            ' has its last dot at position 13, so Substring(0, 12) gives "C:\out\model" and the
            ' folder is "C:\out\model-maps\".
            Dim newRelativeDir As String = outName.Substring(0, InStrRev(outName, ".") - 1) & "-maps\"
            Dim newRelativeByte() As Byte = textEncoding.GetBytes(newRelativeDir & vbNullChar)
            ' A failure to create the folder is swallowed. newDirExists stays False and
            ' At3d_Relocate_Textures is still called.
            If System.IO.Directory.Exists(newRelativeDir) = False Then
                Try
                    System.IO.Directory.CreateDirectory(newRelativeDir)
                    newDirExists = True
                Catch e As Exception
                End Try
            End If

            ' The directory goes to the native side as zero-terminated ANSI bytes, passed through
            ' the first element of the byte array.
            At3dPrototypes.At3d_Relocate_Textures(newRelativeByte(0), 0, 0)

            ' A folder that already existed before this call is never deleted, even if it is
            ' empty. Only a folder created above and left with no files is removed. Delete errors
            ' are ignored.
            If newDirExists Then
                If System.IO.Directory.Exists(newRelativeDir) Then
                    If System.IO.Directory.GetFiles(newRelativeDir).Length <= 0 Then
                        Try
                            System.IO.Directory.Delete(newRelativeDir)
                        Catch e As Exception
                        End Try
                    End If
                End If
            End If

        End If

        ' The output path is passed as zero-terminated ANSI bytes, the library reads it up to the zero.
        Dim byteOutName() As Byte = textEncoding.GetBytes(outName & vbNullChar)
        Logger.Instance.Write("Calling At3d_Write")
        ' The path is passed through the first byte of the zero-terminated array, so the array
        ' must end with vbNullChar as built above.
        At3dPrototypes.At3d_Write(writeType, byteOutName(0), relative)

        ' For these four output types only, the written file is rewritten so that texture paths
        ' inside it are relative to the file's own folder.
        If writeType = At3dPrototypes.At3d_OutType.OUTTYPE_VRML2 _
            Or writeType = At3dPrototypes.At3d_OutType.OUTTYPE_VRML1 _
            Or writeType = At3dPrototypes.At3d_OutType.OUTTYPE_X3D _
            Or writeType = At3dPrototypes.At3d_OutType.OUTTYPE_COLLADA Then
            ' An IOException during the rewrite is shown to the user and the write counts as done.
            ' Any other exception is rethrown with Throw, which keeps its original stack trace.
            Try
                makeRelativeTextures(outName)
            Catch e As System.IO.IOException
                MsgBox(e.ToString)
            Catch e As Exception
                Throw
            End Try
        End If

        bufferWriteFlag = 0

    End Sub
    ''' <summary>
    ''' Rewrites fileName line by line into a .tmp file beside it, removing its own folder prefix
    ''' from every line that contains it, and then replaces the original with the .tmp file. A
    ''' missing file is logged and left alone.
    ''' </summary>
    Private Sub makeRelativeTextures(ByVal fileName As String)
        If System.IO.File.Exists(fileName) = False Then
            Logger.Instance.Write("makeRelativeTextures: File not found " & fileName)
            Exit Sub
        End If

        ' InStrRev gives the 1-based position of the last "\" and is used as a length, so the
        ' prefix keeps the trailing backslash. For example, "C:\out\scene.wrl" gives "C:\out\". A
        ' name with no "\" gives an empty prefix and no replacement.
        Dim filePath As String = fileName.Substring(0, InStrRev(fileName, "\"))
        Dim relativePath As String = ""
        ' The nested Using blocks close both the reader and the writer before the delete and the
        ' move below. Otherwise the original would still be open when it is deleted.
        Using sw As New IO.StreamWriter(System.IO.Path.ChangeExtension(fileName, ".tmp"))
            Using sr As New IO.StreamReader(fileName)
                While sr.EndOfStream = False
                    Dim line As String = sr.ReadLine()
                    ' Empty lines are dropped from the output. Lines holding only spaces are kept.
                    If String.IsNullOrEmpty(line) = False Then
                        If filePath.Length > 0 Then
                            ' The match is exact and case-sensitive. In a matching line the prefix
                            ' is removed and every backslash becomes "/", so
                            ' "C:\out\maps\wood.jpg" becomes "maps/wood.jpg". Lines without the
                            ' prefix keep their backslashes.
                            If line.Contains(filePath) Then line = line.Replace(filePath, relativePath).Replace("\", "/")
                        End If
                        ' Every line is written with CRLF, whatever line endings the file had
                        ' before.
                        sw.Write(line + vbCrLf)
                    End If
                End While
            End Using
        End Using

        ' Delete and move failures are logged, not thrown, so WriteFile's caller does not see
        ' them. File.Move does not overwrite, so after a failed delete the move also fails and the
        ' .tmp file stays beside the original.
        Try
            IO.File.Delete(fileName)
        Catch ex As Exception
            Logger.Instance.Write("makeRelativeTextures: delete failed: " & ex.ToString)
        End Try

        Try
            IO.File.Move(System.IO.Path.ChangeExtension(fileName, ".tmp"), fileName)
        Catch ex As Exception
            Logger.Instance.Write("makeRelativeTextures: move failed: " & ex.ToString)
        End Try

    End Sub
    ''' <summary>
    ''' Replaces oldRelativeDir with newRelativeDir in every non-empty line of fileName and turns
    ''' all backslashes into "/". It works through a .tmp file like makeRelativeTextures, but it is
    ''' Shared and lets delete and move exceptions reach the caller.
    ''' </summary>
    Public Shared Sub RelocateTextureLinks(ByVal fileName As String, ByVal oldRelativeDir As String, ByVal newRelativeDir As String)
        If System.IO.File.Exists(fileName) = False Then
            Exit Sub
        End If

        Using sw As New IO.StreamWriter(System.IO.Path.ChangeExtension(fileName, ".tmp"))
            Using sr As New IO.StreamReader(fileName)
                While sr.EndOfStream = False
                    Dim line As String = sr.ReadLine()
                    If String.IsNullOrEmpty(line) = False Then
                        ' String.Replace throws on an empty search string, so an empty
                        ' oldRelativeDir skips the replacement. The slash conversion still
                        ' happens.
                        If oldRelativeDir.Length > 0 Then
                            line = line.Replace(oldRelativeDir, newRelativeDir)
                        End If
                        ' Unlike makeRelativeTextures, the backslash conversion applies to every
                        ' kept line, not only to lines that matched.
                        sw.Write(line.Replace("\", "/") + vbCrLf)
                    End If
                End While
            End Using
        End Using
        ' The original is deleted only after both streams are closed, and the .tmp file then takes
        ' its name. Any failure here propagates to the caller.
        IO.File.Delete(fileName)
        IO.File.Move(System.IO.Path.ChangeExtension(fileName, ".tmp"), fileName)
    End Sub

End Class
