''' <summary>
''' Entry points of the native 3D conversion library (at3d) and the enums its callers pass. Arrays and
''' structures go over as their first element ByRef, so the library reads or fills the values that follow it.
''' </summary>
Public Module At3dPrototypes

    ''' <summary>Input file types for At3d_Read.</summary>
    Public Enum At3d_InType
        ''' <summary>
        ''' No member has an explicit value, so the members are numbered from 0 in this order, from
        ''' 3DMETAFILE as 0 to XYZ_POINT_CLOUD as 42. At3d_Read receives that number, so inserting
        ''' or reordering a member changes which type the library is asked for.
        ''' </summary>
        INTYPE_3DMETAFILE
        INTYPE_3DSTUDIO
        INTYPE_ARCINFO_ASCII_GRID
        INTYPE_ASCII_DEM
        INTYPE_BINARY_DEM
        INTYPE_BITMAP_TO_3D
        INTYPE_BITMAP_TO_DEM
        INTYPE_CABLEMOD
        INTYPE_CDED
        INTYPE_DXF
        INTYPE_DXF_POINT_CLOUD
        INTYPE_IFF_TO_3D
        INTYPE_IFF_TO_DEM
        INTYPE_IMAGINE
        INTYPE_LIGHTSCAPE
        INTYPE_LIGHTWAVE
        INTYPE_MAXNC_DIGITAL_PROBE
        INTYPE_MAYA
        INTYPE_MAYA_RTG
        INTYPE_MICRODEM
        INTYPE_MODO
        INTYPE_NASTRAN
        INTYPE_REALIMATION
        INTYPE_RENDERWARE
        INTYPE_SCENERY_ANIMATOR
        INTYPE_SCULPT
        INTYPE_SHOPBOT_DIGITAL_PROBE
        INTYPE_STEREOLITHOGRAPHY
        INTYPE_STL
        INTYPE_TECPLOT
        INTYPE_TRUESPACE
        INTYPE_USGS_DEM
        INTYPE_USGS_GTOPO30_SRTM30
        INTYPE_USGS_SDTS
        INTYPE_USGS_SRTM1_SRTM3
        INTYPE_VIDEOSCAPE
        INTYPE_VISTAPRO
        INTYPE_VRML
        INTYPE_WAVEFRONT
        INTYPE_X3D
        INTYPE_XGL_ZGL
        INTYPE_XYZ
        INTYPE_XYZ_POINT_CLOUD
    End Enum

    ''' <summary>Output file types for At3d_Write. At3d_OutType_VRML2_WRL is the first .wrl entry of the output table,
    ''' after which the VRML 2 type follows; Undefined marks an unknown extension.</summary>
    Public Enum At3d_OutType
        ''' <summary>
        ''' −1 lies outside the table; OUTTYPE_3DMETAFILE_ASCII follows it as 0, and each later
        ''' member counts up by one.
        ''' </summary>
        At3d_OutType_Undefined = -1
        OUTTYPE_3DMETAFILE_ASCII
        OUTTYPE_3DMETAFILE_BINARY
        OUTTYPE_3DS_ASCII
        OUTTYPE_3DS_BINARY
        OUTTYPE_ARCINFO_ASCII_GRID
        OUTTYPE_BINARY_DEM
        OUTTYPE_BITMAP
        OUTTYPE_CABLEMOD
        OUTTYPE_COLLADA
        OUTTYPE_DEM_CONTOUR_LINES
        OUTTYPE_DEM_CONTOUR_MAP
        OUTTYPE_DIRECTX_ASCII
        OUTTYPE_DIRECTX_BINARY
        OUTTYPE_DXF
        OUTTYPE_IMAGINE_HUGE_OBJECTS
        OUTTYPE_IMAGINE_ORIGINAL
        OUTTYPE_IV
        OUTTYPE_KERKYTHEA
        OUTTYPE_LIGHTSCAPE
        OUTTYPE_LIGHTWAVE_HUGE_OBJECTS
        OUTTYPE_LIGHTWAVE_ORIGINAL
        OUTTYPE_MAYA_MA
        OUTTYPE_MODO
        OUTTYPE_POVRAY
        OUTTYPE_REALIMATION
        OUTTYPE_RENDERWARE
        OUTTYPE_SCENERY_ANIMATOR
        OUTTYPE_SCULPT
        OUTTYPE_SOFTIMAGE
        OUTTYPE_STL_ASCII
        OUTTYPE_STL_BINARY
        OUTTYPE_TRUESPACE_ASCII
        OUTTYPE_TRUESPACE_BINARY
        OUTTYPE_TURBOSILVER
        OUTTYPE_VIDEOSCAPE
        OUTTYPE_VIEWPOINT_SCENE
        OUTTYPE_VISTAPRO
        ''' <summary>
        ''' Counting from 3DMETAFILE_ASCII as 0, VRML1 is 37 and VRML2 is 38.
        ''' </summary>
        OUTTYPE_VRML1
        OUTTYPE_VRML2
        OUTTYPE_WAVEFRONT
        OUTTYPE_X3D
        OUTTYPE_XGL
        OUTTYPE_ZGL
        ''' <summary>
        ''' An alias with VRML1's value 37, not a new number: a comparison of At3d_OutType values
        ''' cannot tell the two names apart, and converting 37 to text may give either name.
        ''' </summary>
        At3d_OutType_VRML2_WRL = OUTTYPE_VRML1
    End Enum

    ''' <summary>Background types of the viewer.</summary>
    Public Enum At3d_BackgroundType
        ''' <summary>
        ''' Numbered 0 to 4 in this order.
        ''' </summary>
        BACKGROUNDTYPE_DXF_DRAWINGS
        BACKGROUNDTYPE_COLOR_SHADES
        BACKGROUNDTYPE_GREY_SHADES
        BACKGROUNDTYPE_OPENGL
        BACKGROUNDTYPE_LANDSCAPES
    End Enum

    ''' <summary>Material values by id; the callers also pass 4 (specular, F1), 5 (specular colour, F3) and 8 (shininess, F1).</summary>
    Public Enum At3d_MaterialSet
        ''' <summary>
        ''' The ids are explicit because they have gaps. Each one goes with the material functions
        ''' of its suffix: DiffuseColor and Transparency take three Singles through the F3 calls,
        ''' Transparency1 takes one Single and DoubleSided takes one Integer.
        ''' </summary>
        At3d_DiffuseColor_F3 = 3
        At3d_Transparency1_F1 = 9
        At3d_Transparency_F3 = 10
        At3d_DoubleSided_I1 = 14
    End Enum

    ''' <summary>
    ''' Declare binds each entry point by name from the native library at3d when it is first called,
    ''' so a missing library or entry point fails only at that call.
    ''' </summary>
    Public Declare Function At3d_Start Lib "at3d" () As Integer
    Public Declare Function At3d_Stop Lib "at3d" () As Integer
    Public Declare Sub At3d_Clear Lib "at3d" ()
    Public Declare Sub At3d_FormStyle Lib "at3d" (style As Integer)
    Public Declare Sub At3d_SetParent Lib "at3d" (hwnd As IntPtr)
    ''' <summary>
    ''' Byte parameters passed ByRef carry names and text: the caller hands in the first byte of a
    ''' byte array, and the library reads the text from there on.
    ''' </summary>
    Public Declare Sub At3d_SetCaption Lib "at3d" (ByRef caption As Byte)
    Public Declare Sub At3d_WriteFlag Lib "at3d" (flag As Integer, value As Integer)
    ''' <summary>
    ''' The input type goes over as its At3d_InType number, and scale goes by value.
    ''' </summary>
    Public Declare Function At3d_Read Lib "at3d" (inType As At3d_InType, ByRef fileName As Byte, scale As Double) As Integer
    Public Declare Function At3d_Write Lib "at3d" (outType As At3d_OutType, ByRef fileName As Byte, relative As Double) As Integer
    Public Declare Sub At3d_Relocate_Textures Lib "at3d" (ByRef newDir As Byte, flag1 As Integer, flag2 As Integer)
    Public Declare Function At3d_LayerCount Lib "at3d" () As Integer
    ''' <summary>
    ''' The library writes the layer name into the caller's array without being told its length, so
    ''' the array must already be large enough for any name it may return.
    ''' </summary>
    Public Declare Function At3d_GetNextLayer Lib "at3d" (iterator As Integer, ByRef layerName As Byte) As Integer
    Public Declare Function At3d_GetLayerParent Lib "at3d" (ByRef layerName As Byte, ByRef parentName As Byte) As Integer
    Public Declare Function At3d_DeleteLayer Lib "at3d" (ByRef layerName As Byte) As Integer
    ''' <summary>
    ''' counts and minMax are the first elements of an Integer array and a Double array that the
    ''' library fills.
    ''' </summary>
    Public Declare Function At3d_Get_Layer_MinMax Lib "at3d" (ByRef layerName As Byte, ByRef counts As Integer, ByRef minMax As Double) As Integer
    Public Declare Function At3d_2DEdgeCount Lib "at3d" (ByRef layerName As Byte) As Integer
    Public Declare Function At3d_ExtrudePseudo2D_SetLayer Lib "at3d" (ByRef layerName As Byte) As Integer
    Public Declare Function At3d_ExtrudePseudo2D_Get_Mesh_Size Lib "at3d" (ByRef minMax As Double) As Integer
    Public Declare Function At3d_Get_Mesh_To_Landscape_Size Lib "at3d" (ByRef meshToLandscapeMinX As Double) As Integer
    Public Declare Function At3d_GetObjectMinMax Lib "at3d" (ByRef minMax As Double) As Integer
    Public Declare Function At3d_VertNormCalculate Lib "at3d" (ByRef layerName As Byte) As Integer
    Public Declare Sub At3d_Erase_All_Lines Lib "at3d" ()
    ''' <summary>
    ''' The Get calls fill value or rgb; for F3 the caller's Single array needs room for three
    ''' values from the first one on.
    ''' </summary>
    Public Declare Function At3d_GetMaterial_F1 Lib "at3d" (ByRef layerName As Byte, id As Integer, ByRef value As Single) As Integer
    Public Declare Function At3d_GetMaterial_F3 Lib "at3d" (ByRef layerName As Byte, id As Integer, ByRef rgb As Single) As Integer
    Public Declare Function At3d_GetMaterial_I1 Lib "at3d" (ByRef layerName As Byte, id As Integer, ByRef value As Integer) As Integer
    ''' <summary>
    ''' The Set counterparts take the same arguments, so a value read with one suffix is written
    ''' back with the same suffix and id.
    ''' </summary>
    Public Declare Function At3d_SetMaterial_F1 Lib "at3d" (ByRef layerName As Byte, id As Integer, ByRef value As Single) As Integer
    Public Declare Function At3d_SetMaterial_F3 Lib "at3d" (ByRef layerName As Byte, id As Integer, ByRef rgb As Single) As Integer
    Public Declare Function At3d_SetMaterial_I1 Lib "at3d" (ByRef layerName As Byte, id As Integer, ByRef value As Integer) As Integer
    Public Declare Function At3d_TransferFrom_Start Lib "at3d" (flag As Integer) As Integer
    Public Declare Sub At3d_TransferFrom_Stop Lib "at3d" ()
    Public Declare Function At3d_StartReducePolygons Lib "at3d" (flag As Integer) As Integer
    ''' <summary>
    ''' The counts come back through the ByRef Integers, and the layer is named by its first byte as
    ''' elsewhere.
    ''' </summary>
    Public Declare Function At3d_GetReducePolygonsData Lib "at3d" (ByRef layerName As Byte, ByRef faceCount As Integer, ByRef vertexCount As Integer, ByRef faceAreaMax As Integer, ByRef faceAreaMin As Integer) As Integer
    Public Declare Function At3d_SetReducePolygonsNumber Lib "at3d" (ByRef layerName As Byte, faceCount As Integer) As Integer
    Public Declare Function At3d_StopReducePolygons Lib "at3d" (flag As Integer) As Integer
    ''' <summary>
    ''' factors is the first element of a Double array, and the library also reads the values that
    ''' follow it.
    ''' </summary>
    Public Declare Sub At3d_ScaleObject Lib "at3d" (ByRef factors As Double)
    Public Declare Sub At3d_RotateObjectX_180 Lib "at3d" ()
    Public Declare Sub At3d_RotateObjectX_90Plus Lib "at3d" ()
    Public Declare Sub At3d_RotateObjectX_90Minus Lib "at3d" ()
    Public Declare Sub At3d_RotateObjectY_90Plus Lib "at3d" ()
    Public Declare Sub At3d_RotateObjectY_90Minus Lib "at3d" ()
    Public Declare Sub At3d_RotateObjectZ_90Plus Lib "at3d" ()
    Public Declare Sub At3d_RotateObjectZ_90Minus Lib "at3d" ()
    ''' <summary>
    ''' The angles go by value as Doubles, unlike the ByRef array arguments.
    ''' </summary>
    Public Declare Sub At3d_RotateCamera Lib "at3d" (mode As Integer, xAngle As Double, yAngle As Double, zAngle As Double)
    Public Declare Sub At3d_RotateObjectXYZ Lib "at3d" ()
    Public Declare Sub At3d_MergeObjects Lib "at3d" (mode As Integer)
    Public Declare Sub At3d_SetObject_XYCenter_Z0 Lib "at3d" ()
    Public Declare Sub At3d_ViewFront Lib "at3d" ()
    Public Declare Sub At3d_ViewBack Lib "at3d" ()
    Public Declare Sub At3d_ViewLeft Lib "at3d" ()
    Public Declare Sub At3d_ViewRight Lib "at3d" ()
    Public Declare Sub At3d_ViewTop Lib "at3d" ()
    Public Declare Sub At3d_ViewBottom Lib "at3d" ()
    Public Declare Sub At3d_ViewType Lib "at3d" (viewType As Integer)
    Public Declare Function At3d_GetCameraInitialDistance Lib "at3d" (ByRef distance As Double) As Integer
    Public Declare Sub At3d_SetCameraDistance Lib "at3d" (distance As Double)
    Public Declare Sub At3d_PanCamera Lib "at3d" (mode As Integer, dxPixel As Integer, dyPixel As Integer)
    Public Declare Sub At3d_Size Lib "at3d" (width As Integer, height As Integer)
    Public Declare Sub At3d_Show Lib "at3d" ()
    Public Declare Sub At3d_Hide Lib "at3d" ()
    Public Declare Sub At3d_ZoomIn Lib "at3d" ()
    Public Declare Sub At3d_ZoomOut Lib "at3d" ()
    Public Declare Sub At3d_SetColorMap Lib "at3d" (id As Integer, ByRef rgb As Single)
    ''' <summary>
    ''' rgba is the first byte of a buffer that the library fills for the given width and height; no
    ''' length is passed, so the buffer must be at least as large as what it writes.
    ''' </summary>
    Public Declare Function At3d_Get_OGL_Snapshot Lib "at3d" (ByRef rgba As Byte, width As Integer, height As Integer) As Integer

End Module
