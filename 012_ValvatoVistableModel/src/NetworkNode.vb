' Represents a positioned layout object that acts as a network node, holding a network name and a
' layer. The name starts empty, the setter ignores blank values, and the legacy proxy fills the
' name only while it is still blank. During serialization the layer field is blanked, then
' restored once serialization ends.
Imports Valvato.Vistable.TypeLibrary
Imports Valvato.Vistable.TypeLibrary.LayoutObjectTypes
Imports System.ComponentModel
Imports System.Runtime.Serialization

<DataContract(Name:="NetworkObject", IsReference:=True)>
<KnownType(GetType(PositionLayoutObjectBase))>
Partial Public Class NetworkNode
    Inherits PositionLayoutObjectBase
    Implements INode

    Public Sub New(Optional proxy As IEngineProxy = Nothing)
        MyBase.New(proxy)
        _networkName = ""
    End Sub

    Public Sub New(ByVal id As Guid, ByVal type As String, Optional proxy As IEngineProxy = Nothing)
        MyBase.New(id, type, proxy)
        _networkName = ""
    End Sub

    ' Holds the live layer while the node is serialized, so it can be put back afterwards.
    Private _layerDuringSerialization As Object

    <OnSerializing()>
    Public Sub OnSerializing(context As StreamingContext)
        ' Blank the layer so it is not written out; OnSerializedRestoreLayer puts the saved value
        ' back.
        _layerDuringSerialization = _layer
        _layer = ""
    End Sub

    <OnSerialized()>
    Public Sub OnSerializedRestoreLayer(context As StreamingContext)
        _layer = _layerDuringSerialization
        _layerDuringSerialization = Nothing
    End Sub

    <Browsable(False)>
    Public Overloads Sub Delete()
        ' This overload always rejects deletion.
        Throw New NotSupportedException()
    End Sub

    <Browsable(False)>
    Public Overloads Property Layer() As ILayer Implements INode.Layer
        Get
            ' Yields Nothing whenever the stored value is not an ILayer, including the empty
            ' string set during serialization.
            Return TryCast(_Layer, ILayer)
        End Get
        Set(ByVal value As ILayer)
            _Layer = value
        End Set
    End Property

    Public Overloads Property NetworkName As String Implements INode.NetworkName
        Get
            Return _networkName
        End Get
        Set(ByVal value As String)
            ' Blank values are ignored, so this setter can never clear the name.
            If Not String.IsNullOrWhiteSpace(value) Then
                _networkName = value
            End If
        End Set
    End Property


#Region "Legacy data retrieval"

    Public Overrides Sub RetrieveLegacyDataFromProxy()
        MyBase.RetrieveLegacyDataFromProxy()

        ' DirectCast throws InvalidCastException if the proxy is not an ILegacyVisioProxy.
        Dim legacyProxy As ILegacyVisioProxy = DirectCast(Me.Proxy, ILegacyVisioProxy)

        ' AndAlso binds tighter than OrElse, so a Nothing name always enters, while an empty name
        ' enters only if the proxy name is non-empty. For example, name "" with proxy "Net A"
        ' stores "Net A".
        If Me._networkName Is Nothing OrElse Me._networkName.Length < 1 AndAlso legacyProxy.NetworkName IsNot Nothing AndAlso legacyProxy.NetworkName.Length > 0 Then
            ' A Nothing or whitespace-only proxy name stores "" instead.
            If legacyProxy.NetworkName Is Nothing OrElse legacyProxy.NetworkName.Trim().Length < 1 Then
                Me._networkName = ""
            Else
                Me._networkName = legacyProxy.NetworkName
            End If
        End If

        legacyProxy = Nothing
    End Sub

#End Region

End Class
