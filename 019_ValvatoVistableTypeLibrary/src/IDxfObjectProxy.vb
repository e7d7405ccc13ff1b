' Contract for an object built from a DXF drawing, exposing whether conversion is still running,
' scale and rendering settings keyed by the original size, its CAD layers, and placement, size and
' area values.
Imports Valvato.Vistable.TypeLibrary.LayoutObjectTypes
Imports System.Collections.ObjectModel

Public Interface IDxfObjectProxy

    ReadOnly Property IsConversionBusy() As Boolean

    Property FineRendering(ByVal OriginalSize As Cartesian3Dimension) As Boolean
    ''' <summary>
    ''' As the default property, Scale can be read as proxy(size) without naming it.
    ''' </summary>
    Default Property Scale(ByVal OriginalSize As Cartesian3Dimension) As Decimal

    ReadOnly Property NumberOfElementsViaUserCell() As Int64
    ReadOnly Property CadLayerItems() As ObservableCollection(Of ILayer)
    ReadOnly Property OriginalSizeViaUserCell() As Cartesian3Dimension

    Function Win32ToHex(color As Long) As String

    Property PosX() As Int32
    Property PosY() As Int32
    Property PosZ() As Int32
    Property Angle() As Double
    Property Width() As Int32
    Property Length() As Int32
    Property zHeight() As Int32
    ReadOnly Property Area() As Decimal
    Property IsAreaLocked() As Boolean


End Interface
