Imports System.Collections.ObjectModel
Imports System.Runtime.Serialization

Imports Valvato.Vistable.TypeLibrary
Imports Valvato.Vistable.TypeLibrary.Primitives
Imports Valvato.Vistable.TypeLibrary.LayoutObjectTypes


''' <summary>
''' Class representing DxfObjects
''' </summary>

<DataContract(IsReference:=True)>
<KnownType(GetType(PositionDimension3DLayoutObjectBase))>
<KnownType(GetType(FileAsset))>
Public Class DxfObject : Inherits PositionDimension3DLayoutObjectBase : Implements IDxfObject

    Sub New(id As Guid, originalSize As Cartesian3Dimension, Optional proxy As IEngineProxy = Nothing)
        MyBase.New(id, "Dxf", proxy)

        ' OriginalSize must be set before Scale, ScaledSize or FineRendering are used, since
        ' all of them pass it to the proxy.
        Me.OriginalSize = originalSize
    End Sub

    Sub New(proxy As IEngineProxy)
        MyBase.New(proxy)
    End Sub

    Public ReadOnly Property Name As String Implements IDxfObject.Name
        ''' <summary>
        ''' Gets the name of the Dxf file without file extension
        ''' </summary>
        ''' <returns>Returns the name of the Dxf file or subfile
        ''' Example: "Main.dxf" in VisioLyzer, "sub1.12.13.dxf" in ThreeLyzer 
        ''' </returns>
        ''' <remarks></remarks>
        Get
            If UseProxy Then
                Return Proxy.Name
            End If
            ' Without a proxy the name is empty.
            Return ""
        End Get
    End Property

    ''' <summary>
    ''' Gets a collection of the layer names in a Dxf file
    ''' </summary>
    ''' <value>Not applicable</value>
    ''' <returns>Returns a collection of (numbers and) layer names</returns>
    ''' <remarks></remarks>
    Public ReadOnly Property CadLayerItems As ObservableCollection(Of ILayer) Implements IDxfObject.CadLayerItems
        Get
            ' CadLayerItems, Scale, IsConversionBusy and FineRendering keep no cached value.
            ' Each one requires a proxy implementing IDxfObjectProxy and throws otherwise.
            Return CType(Proxy, IDxfObjectProxy).CadLayerItems
        End Get
    End Property

    ''' <summary>
    ''' Not a DataMember, so NumberOfElements, MasterId and OriginalSize are not serialized.
    ''' </summary>
    Public Property NumberOfElements As Int64 Implements IDxfObject.NumberOfElements

    Public Property Scale As Decimal Implements IDxfObject.Scale
        ''' <summary>
        ''' Gets or sets the Scale of the Dxf file
        ''' </summary>
        ''' <value>Required: Double value in the interval (0...infinity], dependent on the original Dxf file dimensions (width, length, height and scale)</value>
        ''' <returns>Returns the current Scale of the Dxf file</returns>
        ''' <remarks></remarks>
        Get
            Return CType(Proxy, IDxfObjectProxy).Scale(OriginalSize)
        End Get
        Set(value As Decimal)
            ' zHeight is rescaled from the old scale to the new one before the proxy changes,
            ' because Scale reads the proxy. Example: zHeight 100 at scale 2, set to 3, gives
            ' 100 / 2 * 3 = 150. A current scale of 0 throws DivideByZeroException. An unset
            ' zHeight of -1 turns negative and is rejected by the zHeight setter.
            zHeight /= Scale
            zHeight *= value
            CType(Proxy, IDxfObjectProxy).Scale(OriginalSize) = value
        End Set
    End Property

    Public ReadOnly Property IsConversionBusy As Boolean Implements IDxfObject.IsConversionBusy
        ''' <summary>
        ''' Determines if a (VistableDoc or IDxfFiles) is sending/processing a Conversion request.
        ''' </summary>
        ''' <returns>Returns True if it is busy processing/generating files</returns>
        ''' <remarks></remarks>
        Get
            Return CType(Proxy, IDxfObjectProxy).IsConversionBusy
        End Get
    End Property

    Public Property MasterId As Guid Implements IDxfObject.MasterId

    ''' <summary>
    ''' The Visio group (cluster) a legacy DXF object's front and rear pieces belonged to.
    ''' </summary>
    Public Property ClusterId As String

    ''' <summary>
    ''' The DXF's files lie in the folder of its master.
    ''' </summary>
    Public ReadOnly Property RootMasterId As Guid Implements IDxfObject.RootMasterId
        Get
            Return MasterId
        End Get
    End Property

    Public Property OriginalSize As Cartesian3Dimension Implements IDxfObject.OriginalSize

    Public ReadOnly Property ScaledSize As Cartesian3Dimension Implements IDxfObject.ScaledSize
        Get
            ' Only width and length are scaled, so 200 x 100 at scale 1.5 gives 300 x 150.
            Return New Cartesian3Dimension(OriginalSize.Width * Scale, OriginalSize.Length * Scale)
        End Get
    End Property

    Public Property FineRendering As Boolean Implements IDxfObject.FineRendering
        ''' <summary>
        ''' Gets or sets a flag determining whether high quality image is shown
        ''' </summary>
        ''' <value>True/False</value>
        ''' <returns>Returns whether FineRendering is turned on (True) or off (False)</returns>
        ''' <remarks></remarks>
        Get
            Return CType(Proxy, IDxfObjectProxy).FineRendering(OriginalSize)
        End Get
        Set(value As Boolean)
            CType(Proxy, IDxfObjectProxy).FineRendering(OriginalSize) = value
        End Set
    End Property

    Public Overrides Sub RetrieveLegacyDataFromProxy()
        MyBase.RetrieveLegacyDataFromProxy()

        With CType(Proxy, ILegacyVisioProxy)
            ' Each call appends another file entry; existing entries are not checked.
            _files.Add(New FileAsset(.PathTo3DFile))
        End With

        With CType(Proxy, IDxfObjectProxy)
            ' These are overwritten unconditionally, unlike the base class values, which are
            ' filled only while unset.
            Me.NumberOfElements = .NumberOfElementsViaUserCell
            Me.OriginalSize = .OriginalSizeViaUserCell
        End With
    End Sub

    ''' <summary>
    ''' DataContractSerializer skips field initializers, so a stream without "Files" leaves this
    ''' Nothing.
    ''' </summary>
    <DataMember(Name:="Files")>
    Private _files As New List(Of IFileAsset)

    Public Property Files As List(Of IFileAsset) Implements IDxfObject.Files
        ''' <summary>
        ''' Gets or sets a list of Files connected with this Shape
        ''' </summary>
        ''' <value>A List(Of FileAsset)</value>
        ''' <returns>A List(Of FileAsset)</returns>
        ''' <remarks></remarks>
        Get
            Return _files
        End Get
        Set(value As List(Of IFileAsset))
            ' The given list is stored as it is, so the caller and this object share it.
            _files = value
        End Set
    End Property

End Class
