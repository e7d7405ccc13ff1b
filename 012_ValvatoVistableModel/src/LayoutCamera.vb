Imports System.Runtime.Serialization

Imports Valvato.Vistable.TypeLibrary
Imports Valvato.Vistable.TypeLibrary.LayoutObjectTypes

''' <summary>
''' Class representing the layout camera
''' </summary>
<DataContract(IsReference:=True)>
<KnownType(GetType(PositionLayoutObjectBase))>
Public Class LayoutCamera : Inherits PositionLayoutObjectBase : Implements ICamera

    ''' <summary>
    ''' Generate a new LayoutCamera
    ''' </summary>
    ''' <param name="proxy">If the Proxy is present, RetrieveDataFromProxy is called automatically and current data is loaded</param>
    ''' <remarks></remarks>
    Sub New(Optional proxy As IEngineProxy = Nothing)
        MyBase.New(proxy)
    End Sub

    Public Property Rotation As Double Implements ICamera.Rotation
        ''' <summary>
        ''' Gets or sets the Rotation of the LegacyVisio 3D camera
        ''' <remarks>DOES NOT change the camera rotation of an already loaded .vis file!</remarks>
        ''' </summary>
        ''' <returns>Double value</returns>
        ''' <remarks>
        ''' Values remain within the range of (-Pi...Pi] in VB.Net
        ''' </remarks>
        Get
            If UseProxy Then
                ' Rotation is cached as read from the proxy. Reading with a proxy casts it to
                ' ICameraProxy and throws if it is anything else.
                _rotation = CType(Proxy, ICameraProxy).Rotation
            End If
            Return _rotation
        End Get
        Set(value As Double)
            If UseProxy Then
                ' With a proxy that is not an ICameraProxy the setter does nothing, not even
                ' updating the cache.
                If Not TypeOf Proxy Is ICameraProxy Then Exit Property
                CType(Proxy, ICameraProxy).Rotation = value
            End If
            _rotation = value
        End Set
    End Property
    <DataMember(Name:="Rotation")>
    Private _rotation As Double

    ''' <summary>
    ''' Gets or sets the Pitch of the Valvato Vistable HiQVisio 3D camera
    ''' </summary>
    ''' <value>Not applicable</value>
    ''' <returns>Double value</returns>
    ''' <remarks>
    ''' Values remain within the range of (-Pi...Pi] in VB.Net
    ''' </remarks>
    Public Property Pitch As Double Implements ICamera.Pitch
        Get
            Return _pitch
        End Get
        Set(value As Double)
            ' Pitch never reaches a proxy.
            _pitch = value
        End Set
    End Property
    <DataMember(Name:="Pitch")>
    Private _pitch As Double

    Public Overrides Sub RetrieveLegacyDataFromProxy()
        MyBase.RetrieveLegacyDataFromProxy()
        ' Pitch is overwritten unconditionally from the legacy proxy, with no unset check.
        _pitch = CType(Proxy, ILegacyVisioProxy).Pitch
    End Sub

End Class
