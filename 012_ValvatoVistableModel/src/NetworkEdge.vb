Imports System.Runtime.Serialization
Imports Valvato.Vistable.TypeLibrary
Imports Valvato.Vistable.TypeLibrary.LayoutObjectTypes
Imports Valvato.Vistable.TypeLibrary.Exceptions

''' <summary>
''' Class representing the edges in the Simulation worlds.
''' </summary>
<DataContract(IsReference:=True, Name:="NetworkEdge")>
<KnownType(GetType(PositionLayoutObjectBase)), KnownType(GetType(NetworkNode))>
Public Class NetworkEdge : Inherits LayoutObjectBase : Implements IEdge

    ''' <summary>
    ''' Generate a new NetworkEdge between given Source and Sink
    ''' </summary>
    ''' <param name="source">ILayoutNode to which the edge is connected at its source</param>
    ''' <param name="sink">ILayoutNode to which the edge is connected at its target</param>
    ''' <param name="networkname">Name of the Network to which this sector belongs</param>
    ''' <param name="id">Each EdgeBase has a unique ID using System.Guid</param>
    ''' <param name="vistableType">String representing the Vistable-Type</param>
    ''' <remarks></remarks>
    Sub New(source As INode, sink As INode, networkname As String, id As Guid, vistableType As String, Optional proxy As IEngineProxy = Nothing)
        ' Source and sink are not checked for Nothing. Direction starts as Both only through
        ' this constructor.
        MyBase.New(id, vistableType, proxy)
        Me.Source = source
        Me.Sink = sink
        Me.NetworkName = networkname
        Direction = EdgeDirections.Both
    End Sub


    ''' <summary>
    ''' The four properties below are DataMembers, so the data contract serializes them. The
    ''' fixed contract name keeps the serialized type name independent of the class name.
    ''' </summary>
    <DataMember()>
    Public Property Direction As EdgeDirections Implements IEdge.Direction
    <DataMember()>
    Public Property NetworkName As String Implements IEdge.NetworkName
    <DataMember()>
    Public Property Sink As INode Implements IEdge.Sink
    <DataMember()>
    Public Property Source As INode Implements IEdge.Source

    Public ReadOnly Property SourceGuid As Guid Implements IEdge.SourceGuid
        Get
            Return Source.Guid
        End Get
    End Property

    Public ReadOnly Property TargetGuid As Guid Implements IEdge.TargetGuid
        Get
            Return Sink.Guid
        End Get
    End Property

End Class
