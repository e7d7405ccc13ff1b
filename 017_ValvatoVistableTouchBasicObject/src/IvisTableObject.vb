Imports Valvato.Vistable.TypeLibrary.Primitives
Imports Valvato.Vistable.BasicObjectProperties

''' <summary>
''' Combines size, DXF, position, 3D, flow point, image and XML attribute members into one
''' contract for a layout object.
''' </summary>
Public Interface IvisTABLEBasicObject
Inherits IDimensionType,
    IDxfProperties,
    IPositionType,
    I3DProperties,
    IFlowPointProvider,
    IImageProperties,
    XMLAttributeProperties




#Region "Public Functions"
Sub CreateTextField()

#End Region

#Region "Public Interfaces"
Property Angle() As Double

Property ObjectType() As String
''' <summary>
''' Write-only, so callers cannot read back a value set through this member.
''' </summary>
WriteOnly Property SetTmpObjectType() As String
Property Color() As VistableColour

Property Text() As String
Property Name() As String

ReadOnly Property Caption() As IvisTableObjectCaption

ReadOnly Property Area() As IvisTableObjectArea
ReadOnly Property AreaTypeString() As String

ReadOnly Property IsFlowObject() As Boolean

ReadOnly Property IsLatched() As Boolean

ReadOnly Property IsCollisionObject() As Boolean

ReadOnly Property Layer() As Valvato.Vistable.TypeLibrary.ILayer

ReadOnly Property LayerCount() As Integer

ReadOnly Property LayerName() As String
ReadOnly Property UID() As String

ReadOnly Property UniqueID() As Guid

''' <summary>
''' Each flag is a distinct bit, so flags can be added or combined with Or. For example, 4 +
''' 8192 = 8196 selects extents in drawing coordinates.
''' </summary>
Enum VisBoundingBoxArgs
    visBBoxUprightWH = 1    ' /vo/
    visBBoxUprightText = 2  ' /tghv/
    visBBoxExtents = 4      ' /x/
    visBBoxIncludeHidden = 16   ' /bh/
    visBBoxIgnoreVisible = 32   ' /nv/
    visBBoxIncludeDataGraphics = 64 ' /dg/
    visBBoxIncludeGuides = 4096 ' /hg/
    visBBoxDrawingCoords = 8192 ' /dc/
    ''' <summary>
    ''' &amp;H4000 is 16384, the next bit above visBBoxDrawingCoords (8192).
    ''' </summary>
    visBBoxNoNonPrint = &H4000
End Enum

''' <summary>
''' The default 8196 is visBBoxExtents (4) plus visBBoxDrawingCoords (8192). Results are
''' converted to millimetres unless convertToMm is False.
''' </summary>
ReadOnly Property BoundingBox(Optional args As Integer = 8196, Optional convertToMm As Boolean = True) As TypeLibrary.IBoundingBoxResult
Overloads Sub UpdateText(lo As TypeLibrary.LayoutObjectTypes.ILayoutObject, Optional setSizeAutomatically As Boolean = False)

#End Region

End Interface

''' <summary>
''' Members take implicit values from 0 in declaration order, so inserting or reordering members
''' changes the number of every later member. Every member except MODULECHILD_LEGACY and the three
''' last ones has its own name string in VisTableObjectServiceProvider.visTableObjectType.
''' </summary>
Friend Enum VistableObjectTypes
''' <summary>
''' Area object on the edge of a node
''' </summary>
''' <remarks></remarks>
AREA

''' <summary>
''' The object is an arrow. Arrows are Master shapes and thus are instantiated as Shapes.
''' </summary>
''' <remarks></remarks>
ARROW

''' <summary>
''' An PNG, JPG...
''' </summary>
''' <remarks></remarks>
IMAGE

''' <summary>
''' The type of a CaD-Representation (Embedded AutoCAD or Legacy Add on free solution)
''' Visal basic of dxf files
''' </summary>
''' <remarks></remarks>
CAD

''' <summary>
''' The type is unknown.
''' </summary>
''' <remarks></remarks>
UNKNOWN

''' <summary>
''' This is the camera object which abstracts the visio page view.
''' </summary>
''' <remarks></remarks>
CAMERA

''' <summary>
''' This is the edge object on a layout.
''' </summary>
''' <remarks></remarks>
EDGE

''' <summary>
''' This is the representation of a node (punkt)
''' </summary>
''' <remarks></remarks>
NODE

''' <summary>
''' This is the representation of a node (Ursprung des Plans)
''' </summary>
''' <remarks></remarks>
ORIGIN

''' <summary>
''' Is a differnt border area of the object on the way to check if it has intersections with other objects
''' </summary>
''' <remarks></remarks>
SAFETYDISTANCE

''' <summary>
''' This is the special object point between shapes.
''' </summary>
''' <remarks></remarks>
AREAHANDLE

''' <summary>
''' Represents an frame object (sinlge frame or frame with one nother subframe)
''' </summary>
''' <remarks></remarks>
FRAME

''' <summary>
''' Represents a frame group object (structure more than 1 frame and groups the frame)
''' </summary>
''' <remarks></remarks>
GROUP

''' <summary>
''' reprents a static text object
''' </summary>
''' <remarks></remarks>
TXT

''' <summary>
''' represents the watermark object
''' </summary>
''' <remarks></remarks>
WATERMARK

''' <summary>
''' represents the circle object drawn on the layout
''' </summary>
''' <remarks></remarks>
CIRCLE

''' <summary>
''' represents the point where the flow starts (start of a edge)
''' </summary>
''' <remarks></remarks>
FLOWHANDLESOURCE

''' <summary>
''' represents the point where the flow ends (end of a edge)
''' </summary>
''' <remarks></remarks>
FLOWHANDLESINK

''' <summary>
''' represents the polygon object
''' </summary>
''' <remarks></remarks>
POLYGON

''' <summary>
''' represents only the polygon point (not polygon)
''' </summary>
''' <remarks></remarks>
POLYGONPOINT

''' <summary>
''' represents as module child
''' </summary>
''' <remarks></remarks>
MODULEOBJECT

''' <summary>
''' represents as module parent
''' </summary>
''' <remarks></remarks>
MODULEMASTER

''' <summary>
''' The legacy child object does not use because it is not more supportet (&lt; 2.1.0.0)
''' </summary>
MODULECHILD_LEGACY


''' <summary>
''' Stored on shapes as MeasurePoint and MeasureLine.
''' </summary>
MEASUREPOINT
MEASURELINE

EXTERNAL
''' <summary>
''' the markup ink was created in version 2.3.0 and is used to draw on the plan
''' </summary>
MARKUPINK
''' <summary>
''' It s the indicator for the EdgeObject
''' </summary>
EDGEINDICATOR

''' <summary>
''' a permanent Measure
''' </summary>
''' <remarks>From 2.4.0.0 used</remarks>
PMEASURE

''' <summary>
''' Stored as TextField, which is distinct from TXT, stored as Text.
''' </summary>
TEXTFIELD

''' <summary>
''' is new in 2.3.5
''' </summary>
DXF

''' <summary>
''' old cad realized with HANA (until 2.3.4)
''' </summary>
LEGACYCADREEMBEDDED

''' <summary>
''' used in build 2.3.4.9 but should not used in future builds
''' </summary>
LEGACYCADFAILBACKPICTURE

''' <summary>
''' Stored under the type name PREVIEWPULK, spelled the same as the member.
''' </summary>
PREVIEWPULK

''' <summary>
''' Stored as Temp2D.
''' </summary>
TEMP2D

''' <summary>
''' Not stored on shapes: no name string reads back as one of these three.
''' </summary>
UNDEFINED
UNDEFINED_PACKET
PACKET
End Enum
