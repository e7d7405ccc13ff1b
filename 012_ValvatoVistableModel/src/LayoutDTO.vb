Imports System.Collections.ObjectModel
Imports System.IO
Imports System.Runtime.Serialization
Imports System.Xml
Imports Valvato.Vistable.TypeLibrary
Imports Valvato.Vistable.TypeLibrary.LayoutObjectTypes
Imports Valvato.Vistable.TypeLibrary.Primitives

''' <summary>
''' The stored form of a layout (LayoutData.v1.xml): its layout objects, layers and area types.
''' Its contract is 017's BasicLayout's (name Layout, same namespace, Objects), so each reads what the other writes.
''' </summary>
<DataContract(IsReference:=True, Name:="Layout")>
<KnownType(GetType(LayoutObjectCollection)), KnownType(GetType(LayerImplementation)), KnownType(GetType(FileAsset)), KnownType(GetType(Structures.Attribute))>
<KnownType(GetType(PhysicalLayoutObject)), KnownType(GetType(Polygon)), KnownType(GetType(Sign)), KnownType(GetType(TextField)), KnownType(GetType(Image)), KnownType(GetType(DxfObject))>
<KnownType(GetType(LayoutCamera)), KnownType(GetType(Measurement)), KnownType(GetType(NetworkNode)), KnownType(GetType(NetworkEdge))>
Public Class LayoutDTO
    Implements ILayout

    Private _fileName As String

    <DataMember(Name:="Objects")>
    Private _objects As New LayoutObjectCollection()

    <DataMember(Name:="Layers")>
    Private _layers As New ObservableCollection(Of ILayer)()

    <DataMember(Name:="AreaTypes")>
    Private _areaTypes As New ObservableCollection(Of String)()

    ''' <param name="path">File the layout is loaded from and saved to.</param>
    Public Sub New(path As String)
        _fileName = path
    End Sub

    Public ReadOnly Property AreaTypes As ObservableCollection(Of String) Implements ILayout.AreaTypes
        Get
            Return _areaTypes
        End Get
    End Property

    Public ReadOnly Property Layers As ObservableCollection(Of ILayer) Implements ILayout.Layers
        Get
            Return _layers
        End Get
    End Property

    Public ReadOnly Property Name As String Implements ILayout.Name
        Get
            Return Path.GetFileNameWithoutExtension(_fileName)
        End Get
    End Property

    Public ReadOnly Property FileName As String Implements ILayout.FileName
        Get
            Return _fileName
        End Get
    End Property

    Public ReadOnly Property OverallObjectCount As Integer Implements ILayout.OverallObjectCount
        Get
            Return _objects.Count
        End Get
    End Property

    Public ReadOnly Property Objects As ILayoutObjectCollection Implements ILayout.Objects
        Get
            Return _objects
        End Get
    End Property

    ''' <summary>
    ''' A stored layout has no selection; this is Nothing.
    ''' </summary>
    Public ReadOnly Property Selection As ISelection Implements ILayout.Selection
        Get
            Return Nothing
        End Get
    End Property

    Public Sub AddAreaType(name As String) Implements ILayout.AddAreaType
        If Not _areaTypes.Contains(name) Then _areaTypes.Add(name)
    End Sub

    Public Function AddLayer(name As String) As ILayer Implements ILayout.AddLayer
        Dim layer As New LayerImplementation(name)
        _layers.Add(layer)
        Return layer
    End Function

    ''' <summary>
    ''' Reads the layout from FileName.
    ''' </summary>
    Public Sub Load() Implements ILayout.Load
        Using reader As XmlReader = XmlReader.Create(_fileName)
            TakeOver(CType(Serializer().ReadObject(reader), LayoutDTO))
        End Using
    End Sub

    ''' <summary>
    ''' Reads the layout from its XML text. An unreadable text throws; an empty one leaves the
    ''' layout empty and sets errorMessage.
    ''' </summary>
    Public Sub LoadFromString(xml As String, ByRef errorMessage As String)
        If String.IsNullOrWhiteSpace(xml) Then
            errorMessage = "No layout data."
            Return
        End If
        Using reader As XmlReader = XmlReader.Create(New StringReader(xml))
            TakeOver(CType(Serializer().ReadObject(reader), LayoutDTO))
        End Using
    End Sub

    ''' <summary>
    ''' Writes the layout to FileName.
    ''' </summary>
    Public Sub Save() Implements ILayout.Save
        Using writer As XmlWriter = XmlWriter.Create(_fileName, New XmlWriterSettings() With {.Indent = True})
            Serializer().WriteObject(writer, Me)
        End Using
    End Sub

    Private Shared Function Serializer() As DataContractSerializer
        Return New DataContractSerializer(GetType(LayoutDTO), Nothing, Integer.MaxValue, False, True, Nothing)
    End Function

    Private Sub TakeOver(loaded As LayoutDTO)
        If loaded._objects IsNot Nothing Then _objects = loaded._objects
        If loaded._layers IsNot Nothing Then _layers = loaded._layers
        If loaded._areaTypes IsNot Nothing Then _areaTypes = loaded._areaTypes
    End Sub

End Class

''' <summary>
''' The layout objects of a LayoutDTO.
''' </summary>
Public Class LayoutObjectCollection
    Inherits Collection(Of ILayoutObject)
    Implements ILayoutObjectCollection
End Class
