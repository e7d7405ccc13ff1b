Imports System.Runtime.Serialization
Imports Valvato.Vistable.TypeLibrary
Imports Valvato.Vistable.TypeLibrary.Primitives
Imports Valvato.Vistable.TypeLibrary.Exceptions

''' <summary>
''' Generic abstract class representing objects having Width(X), Length(Y) and zHeight(Z)
''' To be used in order to force the class definition apart from the IDimensionType/Proxy implementations
''' </summary>

<DataContract()>
<KnownType(GetType(PositionLayoutObjectBase))>
Public MustInherit Class PositionDimension3DLayoutObjectBase : Inherits PositionLayoutObjectBase : Implements IDimensionType, I3DType

    ''' <summary>
    ''' Cached angle. The getter refreshes it from the proxy when UseProxy is set; otherwise
    ''' this value is returned as it is.
    ''' </summary>
    <DataMember(Name:="Angle")>
    Private _angle As Double

    <DataMember(Name:="Width")>
    Private _width As Int32

    <DataMember(Name:="Length")>
    Private _length As Int32

    ''' <summary>
    ''' -1 marks zHeight as not yet set, and RetrieveLegacyDataFromProxy fills it only while it
    ''' still holds -1. The setter rejects negatives, so -1 never comes from it.
    ''' </summary>
    <DataMember(Name:="zHeight")>
    Private _zHeight As Decimal

    <DataMember(Name:="IsAreaLocked")>
    Private _isAreaLocked As Boolean

    ''' <summary>
    ''' Nothing on the three 3D flags means "not set". This lets RetrieveLegacyDataFromProxy
    ''' tell an unset flag apart from an explicit False.
    ''' </summary>
    <DataMember(Name:="Shadow")>
    Private _shadow As Boolean?

    <DataMember(Name:="Transparent")>
    Private _transparent As Boolean?

    <DataMember(Name:="Visible")>
    Private _visible As Boolean?

    Sub New(id As Guid, vistableType As String, Optional proxy As IEngineProxy = Nothing)

        MyBase.New(id, vistableType, proxy)

        ' These markers must match the checks in RetrieveLegacyDataFromProxy.
        ' DataContractSerializer runs no constructor, so a deserialized object keeps its
        ' stored values instead.
        _zHeight = -1.0D
        _isAreaLocked = False
        _shadow = Nothing
        _transparent = Nothing
        _visible = Nothing

    End Sub

    ''' <summary>
    ''' Constructor, saves given BaseProxy given by parameter.
    ''' </summary>
    ''' <param name="proxy">The Proxy containing the actual Vistable object</param>
    ''' <remarks></remarks>
    Sub New(proxy As IEngineProxy)

        MyBase.New(proxy)

        _zHeight = -1.0D
        _isAreaLocked = False
        _shadow = Nothing
        _transparent = Nothing
        _visible = Nothing

    End Sub

    Public Property Angle As Double Implements IDimensionType.Angle
        ''' <summary>
        ''' Gets or sets the Angle of the Shape
        ''' </summary>
        ''' <value></value>
        ''' <returns>Angle of the shape</returns>
        ''' <remarks></remarks>
        Get
            ' On a proxy failure 0 is returned and the cached angle is left as it was.
            If UseProxy Then
                Try
                    _angle = Proxy.Angle
                Catch ex As Exception
                    Return 0.0#
                End Try
            End If
            Return _angle
        End Get
        Set(value As Double)
            ' The cache is updated only after the proxy write succeeds. Any exception from
            ' the proxy write is passed on to the caller and leaves the old angle.
            Try
                If UseProxy Then
                    Proxy.Angle = value
                End If
                _angle = value
            Catch ex As Exception
                Throw
            End Try
        End Set
    End Property

    Public Property Width As Int32 Implements IDimensionType.Width
        ''' <summary>
        ''' Gets or sets the Width of the BaseShape
        ''' </summary>
        ''' <value>Required: non-negative (!) integer value</value>
        ''' <returns>Non-negative integer value</returns>
        ''' <remarks></remarks>
        Get
            If UseProxy Then
                _width = Proxy.Width
            End If
            Return _width
        End Get
        Set(value As Int32)
            ' Zero is rejected as well as negatives. The check runs before the proxy write, so
            ' invalid input changes neither the proxy nor the cache.
            If value <= 0 Then Throw New ArgumentException("DimensionType: non-negative/-zero value required for Width")
            If UseProxy Then
                Proxy.Width = value
            End If
            _width = value
        End Set
    End Property

    Public Property Length As Int32 Implements IDimensionType.Length
        ''' <summary>
        ''' Gets or sets the Length of the BaseShape
        ''' </summary>
        ''' <returns>Non-negative integer value</returns>
        ''' <value>Required: non-negative (!) integer value</value>
        Get
            If UseProxy Then
                _length = Proxy.Length
            End If
            Return _length
        End Get
        Set(value As Int32)
            If value <= 0 Then Throw New ArgumentException("DimensionType: non-negative/-zero value required for Length")
            If UseProxy Then
                Proxy.Length = value
            End If
            _length = value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the zHeight of the base shape (in px).
    ''' </summary>
    ''' <value>Positive decimal value lower or equal than Int32.MaxValue</value>
    ''' <returns>Decimal value containing the zHeight of the BaseShape</returns>
    ''' <remarks>zHeight is the dimension of the object in 3D (side, diameter, etc)</remarks>
    Public Property zHeight As Decimal Implements IDimensionType.zHeight, I3DType.zHeight
        Get
            ' Always the cached value; the proxy is not read back.
            Return _zHeight
        End Get
        Set(value As Decimal)
            ' The upper bound keeps CInt below from overflowing. CInt rounds half to even, so
            ' 2.5 reaches the proxy as 2 and 3.5 as 4, while the cache keeps the exact
            ' decimal.
            If value < 0 Then Throw New ArgumentException("DimensionType: non-negative value required for zHeight")
            If value > Int32.MaxValue Then Throw New ArgumentException("DimensionType: value greater than Int32.MaxValue")
            _zHeight = value
            If UseProxy Then
                Proxy.zHeight = CInt(value)
            End If
        End Set
    End Property

    Public ReadOnly Property Area As Decimal Implements IDimensionType.Area
        ''' <summary>
        ''' Gets the area length occupied by the BaseShape
        ''' </summary>
        ''' <returns>Returns area occupied by the shape</returns>
        ''' <remarks></remarks>
        Get
            If UseProxy Then
                Return Proxy.Area
            End If
            ' Area has no cached value, so it can only be read through a proxy.
            Throw New NotSupportedException()
        End Get
    End Property

    Public Property IsAreaLocked As Boolean Implements IDimensionType.IsAreaLocked
        ''' <summary>
        ''' Gets or sets the IsAreaLocked flag of the BaseShape
        ''' </summary>
        ''' <value>True/False</value>
        ''' <returns>True/False</returns>
        ''' <remarks></remarks>
        Get
            Return _isAreaLocked
        End Get
        Set(value As Boolean)
            ' The proxy is written first, so if that write throws, the cached flag stays
            ' unchanged.
            If UseProxy Then
                Proxy.IsAreaLocked = value
            End If
            _isAreaLocked = value
        End Set
    End Property

    Public Property Shadow As Boolean? Implements I3DType.Shadow
        ''' <summary>
        ''' Gets or sets a flag indicating whether the element casts a shadow
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Get
            Return _shadow
        End Get
        Set(value As Boolean?)
            _shadow = value
            If UseProxy Then
                ' A Nothing flag is sent to the proxy as True, while the cache keeps Nothing.
                Proxy.Shadow = If(value, True)
            End If
        End Set
    End Property

    Public Property Transparent As Boolean? Implements I3DType.Transparent
        ''' <summary>
        ''' Gets or sets a flag indicating whether the element is transparent
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Get
            Return _transparent
        End Get
        Set(value As Boolean?)
            _transparent = value
            If UseProxy Then
                ' A Nothing flag is sent to the proxy as False, while the cache keeps Nothing.
                Proxy.Transparent = If(value, False)
            End If
        End Set
    End Property

    Public Property Visible As Boolean? Implements I3DType.Visible
        ''' <summary>
        ''' Gets or sets a flag indicating whether the element is visible
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks>
        ''' 3D-Vistable: overwrite default value in Proxy (Visible = True),
        ''' 2D-Vistable: value meaningless and will be ignored
        ''' </remarks>
        Get
            Return _visible
        End Get
        Set(value As Boolean?)
            _visible = value
            If UseProxy AndAlso Proxy IsNot Nothing Then
                ' A Nothing flag is sent to the proxy as its default True, while the cache keeps Nothing.
                Proxy.Visible = If(value, True)
            End If
        End Set
    End Property

    Public Overrides Sub RetrieveDataFromProxy()
        Try
            MyBase.RetrieveDataFromProxy()
        Catch ex As OverflowException
            ' Overflow from the base retrieval is rewrapped with this class named; other
            ' exceptions propagate.
            Throw New OverflowException("Error MyBase.RetrieveDataFromProxy for this PositionDimension3DLayoutObjectBase. Maybe this object is out of bounds.", ex)
        Catch ex As Exception
            Throw ex
        End Try
        ' zHeight and the 3D flags are not refreshed here. They come only from the cache or
        ' from the legacy retrieval.
        If Not UseProxy Then Exit Sub
        _angle = Proxy.Angle
        _width = Proxy.Width
        _length = Proxy.Length
    End Sub

    Public Overrides Sub RetrieveLegacyDataFromProxy()
        MyBase.RetrieveLegacyDataFromProxy()
        ' The proxy must implement ILegacyVisioProxy or the cast throws InvalidCastException.
        ' Only unset values are filled, so values already assigned or deserialized take
        ' priority over the legacy proxy.
        With CType(Proxy, ILegacyVisioProxy)
            If Not _shadow.HasValue Then _shadow = .Shadow3D
            If Not _transparent.HasValue Then _transparent = .Transparent3D
            If Not _visible.HasValue Then _visible = .Visible3D
            If _zHeight = -1.0D Then _zHeight = .zHeight
        End With
    End Sub

End Class
