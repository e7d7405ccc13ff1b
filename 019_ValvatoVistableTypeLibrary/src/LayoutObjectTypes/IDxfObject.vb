Imports Valvato.Vistable.TypeLibrary.Primitives
Imports System.Collections.ObjectModel

Namespace LayoutObjectTypes
    ''' <summary>
    ''' Not an INamedType, so its Name is read-only and it has no label or font settings.
    ''' </summary>
    Public Interface IDxfObject
        Inherits ILayoutObject, IPositionType, IDimensionType, Valvato.Vistable.TypeLibrary.Primitives.I3DType, Valvato.Vistable.TypeLibrary.Primitives.IFileAssetType

#Region "Properties"

        ReadOnly Property Name As String
        ReadOnly Property IsConversionBusy() As Boolean

        ''' <summary>
        ''' Scale of the image in percent = ScaledSize.X / OriginalSize.X
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Property Scale As Decimal

        ''' <summary>
        ''' Reference by GUID to the master object
        ''' </summary>
        ''' <value>Guid</value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Property MasterId As System.Guid

        ''' <summary>
        ''' Id of the master whose folder holds the object's files.
        ''' </summary>
        ReadOnly Property RootMasterId As System.Guid

        ''' <summary>
        ''' Number of images/DXF entity objects
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Property NumberOfElements As Long

        ''' <summary>
        ''' CadLayerItems has no setter. Entries change only through the collection itself.
        ''' </summary>
        ReadOnly Property CadLayerItems As ObservableCollection(Of ILayer)

        ''' <summary>
        ''' OriginalSize can be set but ScaledSize cannot. By the Scale description, ScaledSize.X
        ''' follows from OriginalSize.X and Scale.
        ''' </summary>
        Property OriginalSize As Cartesian3Dimension
        ReadOnly Property ScaledSize As Cartesian3Dimension

        ''' <summary>
        ''' Higher quality rendering of spline curves
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks>Setting true can slow down performance</remarks>
        Property FineRendering As Boolean
#End Region

    End Interface
End Namespace
