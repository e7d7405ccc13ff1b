' Models a transport between a source and a sink operation of a product line, carrying a conveyed
' item on an optional load carrier. Quantity is either calculated from the product line's quantity
' and the per-product, per-container and per-transport factors, or kept as a manual value stored
' as a ratio to the product line's quantity, so it scales when that quantity changes. The
' transport type is resolved lazily from the legacy enum against the document's production program
' list, and a placeholder is registered when nothing matches. Change notifications from the
' product line are forwarded after construction and after deserialization, so the product line
' must be set before either.
Imports System.Runtime.Serialization
Imports Valvato.Vistable.Infrastructure.Transportation
Imports Valvato.Vistable.LayoutLibrary

<DataContract(Name:="Transport")>
Public Class Transport
    Inherits ModelBase

    ''' <summary>
    ''' Owning product line. Its Quantity and QuantityNotSpecified drive both quantity computations,
    ''' and its PropertyChanged event is subscribed to, so it must not be Nothing when
    ''' InitEventHandlers runs.
    ''' </summary>
    <DataMember>
    Private productLine As ProductLine

    <OptionalField>
    Private _quantity As Double = 0

    ''' <summary>
    ''' Manual quantity divided by the product line's quantity at the moment it was set.
    ''' CalculateQuantityByOriginalManualValues multiplies it back, so a manual value follows later
    ''' changes of the line quantity.
    ''' </summary>
    <DataMember>
    Private transportQtyDivProductLineQty As Double

    <DataMember>
    Public Property Quantity As Double
        Get
            ' When calculated, the value follows from the factors. Otherwise it is rebuilt from
            ' the stored ratio: for example, a ratio of 0.5 with a line quantity of 80 yields 40.
            Return IIf(IsCalculated, CalculateQuantity(), CalculateQuantityByOriginalManualValues)
        End Get
        Set(ByVal value As Double)
            ' Assignments are ignored while the quantity is calculated, but the change
            ' notification below is raised either way.
            If Not IsCalculated Then
                _quantity = value
                If Not productLine Is Nothing Then
                    ' For example, 30 set on a line of 60 stores 0.5. Without a product line only
                    ' the raw field changes and the ratio keeps its previous value.
                    transportQtyDivProductLineQty = value / productLine.Quantity
                End If
            End If
            RaisePropertyChanged("Quantity")
        End Set
    End Property

    <OptionalField>
    Private _isCalculated As Boolean = True

    <DataMember>
    Public Property IsCalculated As Boolean
        Get
            Return _isCalculated
        End Get
        Set(ByVal value As Boolean)
            _isCalculated = value
            RaisePropertyChanged("IsCalculated")
            ' The getter of Quantity switches between its two computations on this flag, so
            ' listeners must read it again.
            RaisePropertyChanged("Quantity")
        End Set
    End Property

    <OptionalField>
    Private _item As ConveyedItem

    <DataMember>
    Public Property Item As ConveyedItem
        Get
            Return _item
        End Get
        Set(ByVal value As ConveyedItem)
            _item = value
            RaisePropertyChanged("Item")
        End Set
    End Property

    <OptionalField>
    Private _itemsPerContainer As Double = 1

    <DataMember>
    Public Property ItemsPerContainer As Double
        Get
            Return _itemsPerContainer
        End Get
        Set(ByVal value As Double)
            _itemsPerContainer = value
            RaisePropertyChanged("ItemsPerContainer")
            ' This factor divides the calculated quantity, which is why Quantity is also notified.
            ' ContainersPerTransport and QtyPerProduct do the same.
            RaisePropertyChanged("Quantity")
        End Set
    End Property

    <OptionalField>
    Private _containersPerTransport As Double = 1

    <DataMember>
    Public Property ContainersPerTransport As Double
        Get
            Return _containersPerTransport
        End Get
        Set(ByVal value As Double)
            _containersPerTransport = value
            RaisePropertyChanged("ContainersPerTransport")
            RaisePropertyChanged("Quantity")
        End Set
    End Property

    <OptionalField>
    Private _source As Operation

    ''' <summary>
    ''' Source and Sink raise no change notifications and are the only members the equality
    ''' operators compare.
    ''' </summary>
    <DataMember(Name:="Source")>
    Public Property Source As Operation
        Get
            Return _source
        End Get
        Set(value As Operation)
            _source = value
        End Set
    End Property

    <OptionalField>
    Private _sink As Operation

    <DataMember(Name:="Sink")>
    Public Property Sink As Operation
        Get
            Return _sink
        End Get
        Set(value As Operation)
            _sink = value
        End Set
    End Property

    <OptionalField>
    <Obsolete("Obsolete since 2016-07-29: Please use _TransportType Field instead.")>
    Private _type As Valvato.Vistable.Infrastructure.Transportation.TransportationTypeEnum = TransportationTypeEnum.Other

    <Obsolete("Obselete since: 2016-07-29: Please use TransportType Property instead")>
    <DataMember>
    Public Property Type As Valvato.Vistable.Infrastructure.Transportation.TransportationTypeEnum
        Get
            Return _type
        End Get
        Set(value As Valvato.Vistable.Infrastructure.Transportation.TransportationTypeEnum)
            _type = value
            RaisePropertyChanged("Type")
        End Set
    End Property

    <OptionalField>
    Private _TransportType As TransportType = Nothing

    <DataMember>
    Public Property TransportType As TransportType
        Get
            ' Resolved only once. The first read maps the legacy Type onto an entry of the
            ' document's transport type list and caches it in the field; an enum value without a
            ' case leaves the match Nothing.
            If Me._TransportType Is Nothing Then
                Dim matchingTransportType As TransportType = Nothing
                Select Case Me.Type
                    Case TransportationTypeEnum.Crane
                        ' First throws when no entry has the identifier, or when the document or
                        ' program is missing. The exception is swallowed, the match stays Nothing,
                        ' and the placeholder logic below takes over; every case follows this
                        ' pattern.
                        Try
                            matchingTransportType = Me.Document.ProductionProgram.TransportTypeList.Where(Function(x) x.Identifier = "Brückenkran").Select(Function(x) x).First
                        Catch e As Exception

                        End Try
                    Case TransportationTypeEnum.ExternalTransportation
                        Try
                            matchingTransportType = Me.Document.ProductionProgram.TransportTypeList.Where(Function(x) x.Identifier = "ExterneLogistik").Select(Function(x) x).First
                        Catch ex As Exception

                        End Try
                    Case TransportationTypeEnum.Handcart
                        Try
                            matchingTransportType = Me.Document.ProductionProgram.TransportTypeList.Where(Function(x) x.Identifier = "Handwagen").Select(Function(x) x).First
                        Catch ex As Exception

                        End Try
                    Case TransportationTypeEnum.Hanging
                        Try
                            matchingTransportType = Me.Document.ProductionProgram.TransportTypeList.Where(Function(x) x.Identifier = "Hängeförderer").Select(Function(x) x).First
                        Catch ex As Exception

                        End Try
                    Case TransportationTypeEnum.Manual
                        Try
                            matchingTransportType = Me.Document.ProductionProgram.TransportTypeList.Where(Function(x) x.Identifier = "ManuellerTransport").Select(Function(x) x).First
                        Catch ex As Exception

                        End Try
                    Case TransportationTypeEnum.Roller
                        Try
                            matchingTransportType = Me.Document.ProductionProgram.TransportTypeList.Where(Function(x) x.Identifier = "Rollenbahn").Select(Function(x) x).First
                        Catch ex As Exception

                        End Try
                    Case TransportationTypeEnum.Trolley
                        Try
                            matchingTransportType = Me.Document.ProductionProgram.TransportTypeList.Where(Function(x) x.Identifier = "Routenzug").Select(Function(x) x).First
                        Catch ex As Exception

                        End Try
                    Case TransportationTypeEnum.Other
                        Try
                            matchingTransportType = Me.Document.ProductionProgram.TransportTypeList.Where(Function(x) x.Identifier = "Sonstige").Select(Function(x) x).First
                        Catch ex As Exception

                        End Try
                    Case TransportationTypeEnum.Forklift
                        Try
                            matchingTransportType = Me.Document.ProductionProgram.TransportTypeList.Where(Function(x) x.Identifier = "Stapler").Select(Function(x) x).First
                        Catch ex As Exception

                        End Try
                    Case TransportationTypeEnum.Worker
                        Try
                            matchingTransportType = Me.Document.ProductionProgram.TransportTypeList.Where(Function(x) x.Identifier = "WerkerDirekt").Select(Function(x) x).First
                        Catch ex As Exception

                        End Try
                End Select
                ' A transport without a match reuses the placeholder already registered with
                ' the product line's document, or creates one with default costs.
                If matchingTransportType Is Nothing Then
                    ' Lookup failures, such as a product line without a document, are treated as
                    ' finding no placeholder.
                    Try
                        matchingTransportType = Me.productLine.Document.ProductionProgram.TransportTypeList.FirstOrDefault(Function(x) x.Identifier = "Unknown")
                    Catch ex As Exception
                        matchingTransportType = Nothing
                    End Try
                End If
                If matchingTransportType Is Nothing Then
                    ' The new placeholder gets a default cost object and belongs to this
                    ' transport's document, or to the product line's document when this one has
                    ' none.
                    matchingTransportType = New TransportType("Unknown", New TransportationTypeCost)
                    matchingTransportType.Document = Me.Document
                    Try
                        If matchingTransportType.Document Is Nothing Then matchingTransportType.Document = Me.productLine.Document
                        ' Registering it lets later transports find it through the Unknown lookup
                        ' instead of creating another. If this fails, the placeholder stays
                        ' unregistered but is still cached on this transport.
                        Me.productLine.Document.ProductionProgram.TransportTypeList.Add(matchingTransportType)
                    Catch ex As Exception

                    End Try
                End If
                Me._TransportType = matchingTransportType
            End If

            Return _TransportType

        End Get
        Set(value As TransportType)
            ' The assigned type is bound to this transport's document before it is stored.
            If value IsNot Nothing Then value.Document = Me.Document
            Me._TransportType = value

            ' With a document and program present, the type is added to the program's list unless
            ' an entry with the same identifier exists. A lookup failure counts as no match, so
            ' the value is added. The passed instance is stored even when an entry with the same
            ' identifier is already listed.
            If value IsNot Nothing AndAlso Document IsNot Nothing AndAlso Document.ProductionProgram IsNot Nothing Then
                Dim matchingTransportType As TransportType = Nothing
                If Me.Document.ProductionProgram.TransportTypeList IsNot Nothing Then
                    Try
                        matchingTransportType = Me.Document.ProductionProgram.TransportTypeList.Where(Function(x) x.Identifier = value.Identifier).Select(Function(x) x).First
                    Catch e As Exception
                        matchingTransportType = Nothing
                    End Try
                End If

                If matchingTransportType Is Nothing Then
                    Try
                        Me.Document.ProductionProgram.TransportTypeList.Add(value)
                    Catch ex As Exception

                    End Try
                End If
            End If
            RaisePropertyChanged("TransportType")
        End Set
    End Property

    <OptionalField>
    Private _qtyPerProduct As Double = 1

    <DataMember>
    Public Property QtyPerProduct As Double
        Get
            Return _qtyPerProduct
        End Get
        Set(value As Double)
            Dim oldValue = _qtyPerProduct
            _qtyPerProduct = value

            ' Unlike the other setters, this one passes the old and new values with the
            ' notification.
            RaisePropertyChanged("QtyPerProduct", oldValue, value)
            RaisePropertyChanged("Quantity")
        End Set
    End Property

    Private _loadCarrier As LoadCarrier

    ''' <summary>
    ''' The backing field has no OptionalField attribute; OnDeserializing clears it before any
    ''' members are read.
    ''' </summary>
    <DataMember>
    Public Property LoadCarrier As LoadCarrier
        Get
            Return _loadCarrier
        End Get
        Set(value As LoadCarrier)
            _loadCarrier = value
            RaisePropertyChanged("LoadCarrier")
        End Set
    End Property

    Public Shared Operator =(a As Transport, b As Transport) As Boolean
        ' Only the endpoints are compared, so two transports with the same source and sink are
        ' equal whatever their item, quantity or type.
        Return a.Source = b.Source And a.Sink = b.Sink
    End Operator

    Public Shared Operator <>(a As Transport, b As Transport) As Boolean
        Return Not (a = b)
    End Operator

    ''' <summary>
    ''' Every constructor assigns productLine before calling InitEventHandlers, which subscribes to
    ''' it.
    ''' </summary>
    Public Sub New(source As Operation, sink As Operation, productLine As ProductLine)
        MyBase.New()
        Me.Source = source
        Me.Sink = sink
        Me.productLine = productLine
        InitEventHandlers()
    End Sub

    ''' <inheritdoc cref="Transport">
    ''' <param name="item">Describes the Item which is Transportet in this Transport</param>
    ''' </inheritdoc>
    Public Sub New(source As Operation, sink As Operation, productLine As ProductLine, item As ConveyedItem)
        MyBase.New()
        Me.Source = source
        Me.Sink = sink
        Me.productLine = productLine
        Me.Item = item
        InitEventHandlers()
    End Sub

    ''' <inheritdoc cref="Transport">
    ''' <param name="item">Describes the Item which is Transportet in this Transport</param>
    ''' <param name="loadCarrier">Describes the LoadCarrier used in this Transport</param>
    ''' </inheritdoc>
    Public Sub New(source As Operation, sink As Operation, productLine As ProductLine, item As ConveyedItem, loadCarrier As LoadCarrier)
        MyBase.New()
        Me.Source = source
        Me.Sink = sink
        Me.productLine = productLine
        Me.Item = item
        Me.LoadCarrier = loadCarrier
        InitEventHandlers()
    End Sub

    <OnDeserialized>
    Private Sub OnDeserialized(context As System.Runtime.Serialization.StreamingContext)
        ' Data-contract deserialization does not run constructors, so the product line
        ' subscription is made here, after productLine has been restored.
        InitEventHandlers()
    End Sub

    <OnDeserializing>
    Private Sub OnDeserializing(context As System.Runtime.Serialization.StreamingContext)
        ' Runs before members are read, so a stream without a load carrier leaves the property
        ' Nothing.
        LoadCarrier = Nothing
    End Sub

    Private Function CalculateQuantityByOriginalManualValues() As Double

        ' When the line has no specified quantity, the ratio itself is returned, as if the line
        ' quantity were 1.
        If Me.productLine.QuantityNotSpecified Then
            Return transportQtyDivProductLineQty
        Else
            Return Me.productLine.Quantity * transportQtyDivProductLineQty
        End If

    End Function

    Private Function CalculateQuantity() As Double
        Try
            ' Any zero or negative factor yields 0 instead of a division. Example: line quantity
            ' 100, QtyPerProduct 2, 10 items per container and 4 containers per transport gives
            ' 100 * 2 / 10 / 4 = 5.
            If QtyPerProduct > 0 AndAlso ItemsPerContainer > 0 AndAlso ContainersPerTransport > 0 Then

                If productLine.QuantityNotSpecified Then
                    ' An unspecified line quantity counts as one product, and the result is
                    ' rounded to five decimals like the branch below.
                    Return Math.Round(1 * QtyPerProduct / ItemsPerContainer / ContainersPerTransport, 5)
                Else
                    Return Math.Round(productLine.Quantity * QtyPerProduct / ItemsPerContainer / ContainersPerTransport, 5)
                End If
            Else
                Return 0
            End If
        Catch e As Exception
            ' Errors, such as a missing product line, yield 0 rather than propagating to the
            ' property getter.
            Return 0
        End Try
    End Function

    Private Sub InitEventHandlers()
        ' Quantity here is derived from the line's quantity, so the line's Quantity changes are
        ' raised again as this transport's Quantity. A Name change on the line is raised as an
        ' Item change. Each call adds one more handler.
        AddHandler productLine.PropertyChanged, Sub(s, e)
                                                    If e.PropertyName = "Quantity" Then
                                                        RaisePropertyChanged("Quantity")
                                                    End If
                                                    If e.PropertyName = "Name" Then
                                                        RaisePropertyChanged("Item")
                                                    End If
                                                End Sub
    End Sub
End Class
