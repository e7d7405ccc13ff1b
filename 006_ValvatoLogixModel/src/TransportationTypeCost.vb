Imports System.Runtime.Serialization

''' <summary>
''' The contract name is fixed here, so renaming the class keeps the serialized name; only the
''' properties marked DataMember are serialized, so reading data goes through their setters.
''' </summary>
<DataContract(Name:="TransportationTypeCost")>
Public Class TransportationTypeCost
    Inherits ModelBase

    <OptionalField>
    Private _costPerMeter As Double = 0
    <DataMember>
    Public Property CostPerMeter As Double
        Get
            Return _costPerMeter
        End Get
        Set(value As Double)
            _costPerMeter = value
            ' The field is assigned before the notification, so anything reacting to it reads the
            ' new value; the name is a string literal and must change if the property is renamed.
            RaisePropertyChanged("CostPerMeter")
        End Set
    End Property

    <OptionalField>
    Private _fixedInvestmentCosts As Double = 0
    <DataMember>
    Public Property FixedInvestmentCosts As Double
        Get
            Return _fixedInvestmentCosts
        End Get
        Set(value As Double)
            _fixedInvestmentCosts = value
            RaisePropertyChanged("FixedInvestmentCosts")
        End Set
    End Property

    ''' <summary>
    ''' Both flags default to true. The amounts are stored independently of them.
    ''' </summary>
    <OptionalField>
    Private _HasFixedInvestmentCosts As Boolean = True
    ''' <summary>
    ''' DataContractSerializer does not run constructors or field initializers when it deserializes,
    ''' so if this member is missing from the data the flag is False rather than True.
    ''' </summary>
    <DataMember>
    Public Property HasFixedInvestmentCosts As Boolean
        Get
            Return _HasFixedInvestmentCosts
        End Get
        Set(value As Boolean)
            _HasFixedInvestmentCosts = value
            RaisePropertyChanged("HasFixedInvestmentCosts")
        End Set
    End Property

    <OptionalField>
    Private _HasVariableInvestmentCosts As Boolean = True
    <DataMember>
    Public Property HasVariableInvestmentCosts As Boolean
        Get
            Return _HasVariableInvestmentCosts
        End Get
        Set(value As Boolean)
            _HasVariableInvestmentCosts = value
            RaisePropertyChanged("HasVariableInvestmentCosts")
        End Set
    End Property

    <OptionalField>
    Private _variableInvestmentCosts As Double = 0

    <DataMember>
    Public Property VariableInvestmentCosts As Double
        Get
            Return _variableInvestmentCosts
        End Get
        Set(value As Double)
            _variableInvestmentCosts = value
            RaisePropertyChanged("VariableInvestmentCosts")
        End Set
    End Property

    ''' <summary>
    ''' The amounts start at 0 and both flags at True.
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' The parameter HasVariableInvestmentCosts is a Double and shares the property's name.
    ''' Because VB names are case-insensitive, the properties are reached through Me.
    ''' </summary>
    Public Sub New(ByVal costMeter As Double, ByVal fixedInvestmentCosts As Double, ByVal hasFixedInvestmentCost As Boolean, ByVal HasVariableInvestmentCosts As Double, variableInvestmentCosts As Double)
        MyBase.New()
        ' Each assignment goes through its property setter, so this constructor raises five change
        ' notifications in order.
        Me.CostPerMeter = costMeter
        Me.FixedInvestmentCosts = fixedInvestmentCosts
        Me.HasFixedInvestmentCosts = hasFixedInvestmentCost
        ' Any non-zero value, including NaN, sets the flag. For example, 0 gives False and 2.5
        ' gives True.
        Me.HasVariableInvestmentCosts = Not HasVariableInvestmentCosts = 0
        ' This amount is stored whatever flag the previous line produced, so a 0 flag argument
        ' still keeps a non-zero amount.
        Me.VariableInvestmentCosts = variableInvestmentCosts
    End Sub
End Class
