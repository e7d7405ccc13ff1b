Imports System.Runtime.Serialization

Imports Valvato.Vistable.TypeLibrary
Imports Valvato.Vistable.TypeLibrary.Primitives


''' <summary>
''' Generic abstract class representing objects having PosX, PosY and PosZ
''' To be used in order to force the class definition apart from the IPositionType/Proxy implementations
''' </summary>
<DataContract()>
<KnownType(GetType(LayoutObjectBase))>
Public MustInherit Class PositionLayoutObjectBase : Inherits LayoutObjectBase : Implements IPositionType

    <DataMember(Name:="PosX")>
    Private _posX As Int32

    <DataMember(Name:="PosY")>
    Private _posY As Int32

    ''' <summary>
    ''' Int32.MinValue marks PosZ as not set. RetrieveLegacyDataFromProxy replaces it only while
    ''' it still holds this value.
    ''' </summary>
    <DataMember(Name:="PosZ")>
    Private _posZ As Int32 = Int32.MinValue

    Sub New(id As Guid, vistableType As String, Optional proxy As IEngineProxy = Nothing)
        MyBase.New(id, vistableType, proxy)
    End Sub

    Sub New(proxy As IEngineProxy)
        MyBase.New(proxy)
    End Sub

    Public Property PosX As Int32 Implements IPositionType.PosX
        ''' <summary>
        ''' Gets or sets the x-coordinate
        ''' </summary>
        ''' <value>Any integer value</value>
        ''' <returns>Any integer value</returns>
        ''' <remarks></remarks>
        Get
            ' The cached coordinate is refreshed on every read while UseProxy is set.
            If UseProxy Then
                _posX = Proxy.PosX
            End If
            Return _posX
        End Get
        Set(value As Int32)
            ' The proxy is written first, so a failing proxy write leaves the cached
            ' coordinate unchanged.
            If UseProxy Then
                Proxy.PosX = value
            End If
            _posX = value
        End Set
    End Property

    Public Property PosY As Int32 Implements IPositionType.PosY
        ''' <summary>
        ''' Gets or sets the y-coordinate
        ''' </summary>
        ''' <value>Any integer value</value>
        ''' <returns>Any integer value</returns>
        ''' <remarks></remarks>
        Get
            If UseProxy Then
                _posY = Proxy.PosY
            End If
            Return _posY
        End Get
        Set(value As Int32)
            If UseProxy Then
                Proxy.PosY = value
            End If
            _posY = value
        End Set
    End Property

    Public Overridable Property PosZ As Int32 Implements IPositionType.PosZ
        ''' <summary>
        ''' Gets or sets the z-coordinate
        ''' </summary>
        ''' <value>Any integer value</value>
        ''' <returns>Any integer value</returns>
        ''' <remarks></remarks>
        ''' <remarks>Has to be overwritten depending on the flat (2D) / spatial (3D) proxy</remarks>
        Get
            ' Unlike PosX and PosY, PosZ is never read back from the proxy.
            Return _posZ
        End Get
        Set(value As Int32)
            _posZ = value
            ' The proxy is written whenever one exists, even with UseProxy off. It is written
            ' after the cache, so a failing proxy write still leaves the new value cached.
            If Proxy IsNot Nothing Then
                Proxy.PosZ = value
            End If
        End Set
    End Property

    Public Overrides Sub RetrieveDataFromProxy()
        MyBase.RetrieveDataFromProxy()
        ' The base retrieval runs even without a proxy; only the coordinates here depend on
        ' UseProxy.
        If Not UseProxy Then
            Exit Sub
        End If
        Try
            ' Overflow is rewrapped with the axis named so the failing coordinate can be
            ' identified. PosZ is not retrieved here.
            _posX = Proxy.PosX
        Catch ex As OverflowException
            Throw New OverflowException("Error resolving Proxy.PosX for current proxy. Maybe this proxy is far out of bounds.", ex)
        Catch ex As Exception
            Throw ex
        End Try
        Try
            _posY = Proxy.PosY
        Catch ex As OverflowException
            Throw New OverflowException("Error resolving Proxy.PosY for current proxy. Maybe this proxy is far out of bounds.", ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Public Overrides Sub RetrieveLegacyDataFromProxy()
        MyBase.RetrieveLegacyDataFromProxy()
        With CType(Proxy, ILegacyVisioProxy)
            If _posZ = Int32.MinValue Then _posZ = .PosZ
        End With
    End Sub

End Class
