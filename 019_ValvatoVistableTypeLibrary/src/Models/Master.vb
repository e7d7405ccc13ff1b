Imports System.IO
Imports System.Runtime.Serialization
Imports Valvato.Vistable.TypeLibrary.LayoutObjectTypes
Imports Valvato.Vistable.TypeLibrary.Primitives
Imports Valvato.Vistable.TypeLibrary.Storage

Namespace Models
    ''' <summary>
    ''' A master (model template) of the repository. It is stored as master.xml in its own folder,
    ''' BasePath, which also holds its file assets.
    ''' </summary>
    <DataContract(IsReference:=True), KnownType(GetType(FileAsset)), KnownType(GetType(LayerImplementation)), KnownType(GetType(Structures.Attribute))>
    Public Class Master
        Implements IMaster

        ''' <summary>
        ''' This constructor is the only way to set Guid and VistableType apart from deserialization
        ''' and CopyToNew. DataContractSerializer runs neither constructors nor field initializers
        ''' when it reads. So the New List and New Dictionary initializers below only matter for
        ''' masters built in code; a read master gets its collections from the stored data.
        ''' </summary>
        Public Sub New(id As Guid, vistableType As String)
            _guid = id
            _vistableType = vistableType
        End Sub

        ''' <summary>
        ''' Reads a master.xml; BasePath becomes the folder of the file.
        ''' </summary>
        Public Shared Function Deserialize(path As String) As Master
            ' The file itself carries no folder, so DataStorage returns a master whose BasePath is
            ' Nothing.
            Dim m As Master = DataStorage(Of Master).Load(path)
            ' BasePath has no DataMember, so it must be rebuilt from the file location. Without
            ' it, Serialize() and CopyToNew would have no folder for the master and its file
            ' assets.
            m.BasePath = IO.Path.GetDirectoryName(path)
            Return m
        End Function

        ''' <summary>
        ''' Writes master.xml into BasePath.
        ''' </summary>
        Public Sub Serialize() Implements IMaster.Serialize
            ' BasePath must be set first, either by Deserialize or by the caller as the tests do.
            ' Path.Combine throws ArgumentNullException when BasePath is Nothing.
            Serialize(Path.Combine(BasePath, "master.xml"))
        End Sub

        Public Sub Serialize(path As String) Implements IMaster.Serialize
            DataStorage(Of Master).Save(Me, path)
        End Sub

#Region "ILayoutObject"
        ''' <summary>
        ''' The Guid is stored under the name "Guid" but has no setter. Once constructed, it changes
        ''' only in CopyToNew, which writes the field of the new copy directly.
        ''' </summary>
        <DataMember(Name:="Guid")> Private _guid As Guid
        Public ReadOnly Property Guid As Guid Implements ILayoutObject.Guid
            Get
                Return _guid
            End Get
        End Property

        <DataMember(Name:="VistableType")> Private _vistableType As String
        Public ReadOnly Property VistableType As String Implements ILayoutObject.VistableType
            Get
                Return _vistableType
            End Get
        End Property

        <DataMember()> Public Property Color2D As String Implements ILayoutObject.Color2D
        <DataMember()> Public Property Layer As ILayer Implements ILayoutObject.Layer
        <DataMember()> Public Property HeadOfGroup As Guid Implements ILayoutObject.HeadOfGroup
        <DataMember()> Public Property LoiReference As String Implements ILayoutObject.LoiReference

        ''' <summary>
        ''' Nothing means the lock state was never set, as opposed to an explicit False.
        ''' </summary>
        <DataMember(Name:="IsLocked")> Private _isLocked As Boolean?
        Public Property IsLocked(Optional allowNullableRead As Boolean = False) As Boolean? Implements ILayoutObject.IsLocked
            Get
                Return _isLocked
            End Get
            Set(value As Boolean?)
                _isLocked = value
            End Set
        End Property

        ''' <summary>
        ''' This flag has no DataMember, so a master read from file or made by CopyToNew is never
        ''' pending deletion. Delete only sets it, and no member of this class clears it.
        ''' </summary>
        Private _isDeletionPending As Boolean
        Public ReadOnly Property IsDeletionPending As Boolean Implements ILayoutObject.IsDeletionPending
            Get
                Return _isDeletionPending
            End Get
        End Property

        ''' <summary>
        ''' Proxy and UseProxy are not stored, so they are empty after reading and in copies.
        ''' </summary>
        Public Property Proxy As IEngineProxy Implements ILayoutObject.Proxy
        Public Property UseProxy As Boolean Implements ILayoutObject.UseProxy

        Public Sub Delete() Implements ILayoutObject.Delete
            _isDeletionPending = True
        End Sub

        ''' <summary>
        ''' A master is not drawn, so it has no proxy data to fetch.
        ''' </summary>
        Public Sub RetrieveDataFromProxy() Implements ILayoutObject.RetrieveDataFromProxy
        End Sub

        ''' <summary>
        ''' A master is not placed, so this and AsPhysicalLayoutObject return Nothing. Callers must
        ''' test the result before they use it.
        ''' </summary>
        Public Function AsPositionType() As IPositionType Implements ILayoutObject.AsPositionType
            Return Nothing
        End Function

        ''' <summary>
        ''' Master implements the dimension, 3D and named interfaces itself, so these casts return
        ''' the same object.
        ''' </summary>
        Public Function AsDimensionType() As IDimensionType Implements ILayoutObject.AsDimensionType
            Return Me
        End Function

        Public Function As3DType() As I3DType Implements ILayoutObject.As3DType
            Return Me
        End Function

        Public Function AsNamedType() As INamedType Implements ILayoutObject.AsNamedType
            Return Me
        End Function

        Public Function AsPhysicalLayoutObject() As IPhysicalLayoutObject Implements ILayoutObject.AsPhysicalLayoutObject
            Return Nothing
        End Function

        ''' <summary>
        ''' A copy of all stored values under the given Guid.
        ''' </summary>
        Public Function CopyToNew(newGuid As Guid) As ILayoutObject Implements ILayoutObject.CopyToNew
            ' The copy is made by writing this master with DataContractSerializer and reading it
            ' back. Only DataMember values travel, so the copy gets its own Layer, Attributes,
            ' Files and Tags objects rather than sharing these. Proxy, UseProxy and the
            ' pending-deletion flag start at their defaults.
            Dim serializer As New DataContractSerializer(GetType(Master))
            Using ms As New MemoryStream()
                serializer.WriteObject(ms, Me)
                ' The stream must be rewound before reading, or ReadObject would start at the end
                ' of the data it just wrote.
                ms.Position = 0
                Dim copy = CType(serializer.ReadObject(ms), Master)
                ' The stored Guid is overwritten after reading, so the copy never keeps the
                ' source's identity.
                copy._guid = newGuid
                ' BasePath is not a DataMember, so it is copied by hand. The copy then points at
                ' the same folder and file assets as the source.
                copy.BasePath = BasePath
                Return copy
            End Using
        End Function

        Public Function CopyToNew() As ILayoutObject Implements ILayoutObject.CopyToNew
            ' The copy gets a fresh random Guid.
            Return CopyToNew(System.Guid.NewGuid())
        End Function
#End Region

#Region "INamedType"
        <DataMember()> Public Property Name As String Implements INamedType.Name
        <DataMember()> Public Property ShowLabel As Boolean? Implements INamedType.ShowLabel
        <DataMember()> Public Property ShowAreaLabel As Boolean? Implements INamedType.ShowAreaLabel
        <DataMember()> Public Property FontSize As Decimal? Implements INamedType.FontSize

        Public Sub DecreaseFontSize() Implements INamedType.DecreaseFontSize
            ' This divides by 1.5, e.g. 12 becomes 8. A FontSize of Nothing stays Nothing, because
            ' arithmetic on a Nullable Decimal with Nothing yields Nothing.
            FontSize = FontSize / 1.5D
        End Sub

        Public Sub IncreaseFontSize() Implements INamedType.IncreaseFontSize
            ' This is the inverse of DecreaseFontSize, e.g. 8 becomes 12.
            FontSize = FontSize * 1.5D
        End Sub

        Public Sub EqualizeFontSize() Implements INamedType.EqualizeFontSize
        End Sub
#End Region

#Region "IDimensionType, I3DType"
        <DataMember()> Public Property Angle As Double Implements IDimensionType.Angle
        <DataMember()> Public Property Width As Integer Implements IDimensionType.Width
        <DataMember()> Public Property Length As Integer Implements IDimensionType.Length
        ''' <summary>
        ''' This one property serves both IDimensionType.zHeight and I3DType.zHeight, so both views
        ''' always see the same value.
        ''' </summary>
        <DataMember()> Public Property zHeight As Decimal Implements IDimensionType.zHeight, I3DType.zHeight

        ''' <summary>
        ''' Width times Length.
        ''' </summary>
        Public ReadOnly Property Area As Decimal Implements IDimensionType.Area
            Get
                ' Both factors are widened to Decimal before multiplying. Width 50000 times Length
                ' 50000 gives 2,500,000,000, which would overflow Integer arithmetic but fits in
                ' Decimal.
                Return CDec(Width) * CDec(Length)
            End Get
        End Property

        <DataMember()> Public Property IsAreaLocked As Boolean Implements IDimensionType.IsAreaLocked
        <DataMember()> Public Property Shadow As Boolean? Implements I3DType.Shadow
        <DataMember()> Public Property Transparent As Boolean? Implements I3DType.Transparent
        <DataMember()> Public Property Visible As Boolean? Implements I3DType.Visible
#End Region

#Region "IAttributeType, IFileAssetType"
        ''' <summary>
        ''' Attributes are keyed by their Name.
        ''' </summary>
        <DataMember()> Public Property Attributes As New Dictionary(Of String, ILayoutObjectAttribute) Implements IAttributeType.Attributes

        Public Sub AttributesAdd(value As ILayoutObjectAttribute) Implements IAttributeType.AttributesAdd
            ' The indexer inserts or replaces, so adding a second attribute with the same name
            ' overwrites the first instead of throwing as Dictionary.Add would.
            Attributes(value.Name) = value
        End Sub

        Public Sub AttributesRemove(name As String) Implements IAttributeType.AttributesRemove
            ' Removing a name that is not present does nothing; Dictionary.Remove just returns
            ' False.
            Attributes.Remove(name)
        End Sub

        <DataMember()> Public Property Files As New List(Of IFileAsset) Implements IFileAssetType.Files
#End Region

#Region "IResourceType"
        <DataMember()> Public Property IsFlowObject As Boolean? Implements IResourceType.IsFlowObject
        <DataMember()> Public Property IsCollisionObject As Boolean? Implements IResourceType.IsCollisionObject
        <DataMember()> Public Property AreaType As String Implements IResourceType.AreaType

        <DataMember(Name:="FlowPointInRelative")> Private _flowPointInRelative As Position
        ''' <summary>
        ''' The getter and setter pass the backing field straight through.
        ''' </summary>
        Public Property FlowPointInRelative(Optional allowNullableRead As Boolean = False) As Position Implements IResourceType.FlowPointInRelative
            Get
                Return _flowPointInRelative
            End Get
            Set(value As Position)
                _flowPointInRelative = value
            End Set
        End Property

        <DataMember(Name:="FlowPointOutRelative")> Private _flowPointOutRelative As Position
        Public Property FlowPointOutRelative(Optional allowNullableRead As Boolean = False) As Position Implements IResourceType.FlowPointOutRelative
            Get
                Return _flowPointOutRelative
            End Get
            Set(value As Position)
                _flowPointOutRelative = value
            End Set
        End Property

        ''' <summary>
        ''' A master is not placed, so its flow points are the relative ones.
        ''' </summary>
        Public ReadOnly Property FlowPointIn As Position Implements IResourceType.FlowPointIn
            Get
                ' The relative flow point doubles as the absolute one, so FlowPointIn and
                ' FlowPointInRelative always return the same object.
                Return _flowPointInRelative
            End Get
        End Property

        Public ReadOnly Property FlowPointOut As Position Implements IResourceType.FlowPointOut
            Get
                ' FlowPointOut mirrors FlowPointOutRelative the same way.
                Return _flowPointOutRelative
            End Get
        End Property

        <DataMember()> Public Property OriginalSafetySize As Cartesian3Dimension Implements IResourceType.OriginalSafetySize
#End Region

#Region "IMaster"
        ''' <summary>
        ''' Folder of the master; not stored, set when it is read or placed.
        ''' </summary>
        Public Property BasePath As String Implements IMaster.BasePath
        <DataMember()> Public Property ImportRotation As RotationValue Implements IMaster.ImportRotation
        ''' <summary>
        ''' ModelsId and OffsetPosZ are stored Integers and are used nowhere else in this class.
        ''' </summary>
        <DataMember()> Public Property ModelsId As Integer Implements IMaster.ModelsId
        <DataMember()> Public Property Tags As New List(Of String) Implements IMaster.Tags
        <DataMember()> Public Property OffsetPosZ As Integer Implements IMaster.OffsetPosZ
#End Region

    End Class
End Namespace
