' Holds one transportation type's cost per meter, together with its fixed and variable investment
' costs. The class is marked for data-contract serialization, and every setter raises a
' property-change notification. Two read-only flags use the type's enum value to decide which of
' the investment cost kinds apply to that type. CompareTo orders instances by the transportation
' type's name, so lists of costs can be sorted.
Imports System.Runtime.Serialization
Imports Valvato.Vistable.Infrastructure.Transportation

''' <summary>
''' Object to represent variable and fixed transport costs
''' </summary>
<Obsolete("2016-07-29: Please use TransportationTypeCost instead and also use Valvato.Logix.Model.TransportType")>
<DataContract(Name:="TransportCost")>
Partial Public Class TransportCost
    Inherits ModelBase
    Implements IComparable

    <OptionalField>
    Private _transportationType As TransportationType
    <OptionalField>
    Private _costPerMeter As Double
    <OptionalField>
    Private _fixedInvestmentCosts As Double
    <OptionalField>
    Private _variableInvestmentCosts As Double

    ''' <summary>
    ''' Sets Document first, then the type and the per-meter cost. Both investment costs are not set
    ''' here, so they stay at 0.0 until assigned.
    ''' </summary>
    Public Sub New(transportType As TransportationType, cost As Double, parentDocument As Document)
        Me.Document = parentDocument
        Me.TransportationType = transportType
        Me.CostPerMeter = cost
    End Sub

    <DataMember()>
    Public Property TransportationType As TransportationType
        Get
            Return _transportationType
        End Get
        Set(value As TransportationType)
            _transportationType = value
            ' The string passed to RaisePropertyChanged must match the property name exactly, or
            ' bound listeners will not see the change.
            RaisePropertyChanged("TransportationType")
        End Set
    End Property

    <DataMember()>
    Public Property CostPerMeter() As Double
        Get
            Return _costPerMeter
        End Get
        Set(ByVal value As Double)
            _costPerMeter = value
            RaisePropertyChanged("CostPerMeter")
        End Set
    End Property

    <DataMember()>
    Public Property FixedInvestmentCosts() As Double
        Get
            Return _fixedInvestmentCosts
        End Get
        Set(ByVal value As Double)
            _fixedInvestmentCosts = value
            RaisePropertyChanged("FixedInvestmentCosts")
        End Set
    End Property

    <DataMember()>
    Public Property VariableInvestmentCosts() As Double
        Get
            Return _variableInvestmentCosts
        End Get
        Set(ByVal value As Double)
            _variableInvestmentCosts = value
            RaisePropertyChanged("VariableInvestmentCosts")
        End Set
    End Property

    ''' <summary>
    ''' A transportation type must be assigned before this is read, because the field is
    ''' dereferenced without a null check. For example, Forklift yields True while Trolly yields
    ''' False.
    ''' </summary>
    Public ReadOnly Property HasFixedInvestmentCosts As Boolean
        Get
            Select Case Me._transportationType.TransportationType
                Case TransportationTypeEnum.OverheadConveyor
                    Return True
                Case TransportationTypeEnum.CustomTransport
                    Return True
                Case TransportationTypeEnum.Forklift
                    Return True
                Case TransportationTypeEnum.Trolly
                    Return False
                Case TransportationTypeEnum.Robot
                    Return True
                Case TransportationTypeEnum.ConveyorTrack
                    Return True
                Case TransportationTypeEnum.BulldozerTrack
                    Return True
                Case CType(1, TransportationTypeEnum)
                    Return True
                Case TransportationTypeEnum.Pipes
                    Return False
                Case TransportationTypeEnum.Tugger
                    Return False
                ' Any enum value not listed above falls through to here and reports no fixed
                ' investment costs.
                Case Else
                    Return False
            End Select
        End Get
    End Property

    ''' <summary>
    ''' Uses the same enum cases as HasFixedInvestmentCosts but with different results. For example,
    ''' Forklift has both cost kinds, OverheadConveyor has only fixed costs, and Trolly has neither.
    ''' </summary>
    Public ReadOnly Property HasVariableInvestmentCosts As Boolean
        Get
            Select Case Me._transportationType.TransportationType
                Case TransportationTypeEnum.OverheadConveyor
                    Return False
                Case TransportationTypeEnum.CustomTransport
                    Return False
                Case TransportationTypeEnum.Forklift
                    Return True
                Case TransportationTypeEnum.Trolly
                    Return False
                Case TransportationTypeEnum.Robot
                    Return True
                Case TransportationTypeEnum.ConveyorTrack
                    Return True
                Case TransportationTypeEnum.BulldozerTrack
                    Return True
                Case CType(1, TransportationTypeEnum)
                    Return False
                Case TransportationTypeEnum.Pipes
                    Return False
                Case TransportationTypeEnum.Tugger
                    Return False
                Case Else
                    Return False
            End Select
        End Get
    End Property

    Public Function CompareTo(obj As Object) As Integer Implements IComparable.CompareTo
        ' Nothing counts as smaller than this instance, so it sorts first.
        If obj Is Nothing Then Return 1
        Dim otherCost As TransportCost = TryCast(obj, TransportCost)
        If otherCost IsNot Nothing Then
            ' Orders by the transportation type's Name using String.CompareTo, which is
            ' culture-sensitive. Both instances need a non-null TransportationType for this to
            ' work.
            Return Me.TransportationType.Name.CompareTo(otherCost.TransportationType.Name)
        Else
            ' Mixing other types into a sorted collection of TransportCost objects ends up here
            ' with an exception.
            Throw New ArgumentException("Object is not an TransportCost")
        End If
    End Function
End Class
