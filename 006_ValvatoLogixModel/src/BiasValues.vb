Imports System.Runtime.Serialization

''' <summary>
''' Serializable bias values of the production program, see <see cref="IBiasValues"/>.
''' </summary>
<DataContract(Name:="BiasValues")>
Public Class BiasValues
    Implements IBiasValues

    ''' <summary>
    ''' Every property is a DataMember, so the DataContractSerializer writes and reads all ten under
    ''' their property names.
    ''' </summary>
    <DataMember> Public Property ProductLineNameLegacy As String Implements IBiasValues.ProductLineNameLegacy
    <DataMember> Public Property ProductLineQuantityLegacy As Double Implements IBiasValues.ProductLineQuantityLegacy
    <DataMember> Public Property TotalEffortBias As Double Implements IBiasValues.TotalEffortBias
    <DataMember> Public Property TotalEffortBiasManuallySet As Boolean Implements IBiasValues.TotalEffortBiasManuallySet
    ''' <summary>
    ''' This dictionary is keyed by String, while TransportTypeCostBias is keyed by TransportType
    ''' objects. The two are stored as separate members and nothing in this class keeps them in
    ''' step. The two effort dictionaries pair up the same way.
    ''' </summary>
    <DataMember> Public Property TransportTypeCostBiasLegacy As Dictionary(Of String, Double) Implements IBiasValues.TransportTypeCostBiasLegacy
    <DataMember> Public Property TransportTypeCostBias As Dictionary(Of TransportType, Double) Implements IBiasValues.TransportTypeCostBias
    <DataMember> Public Property TransportTypeEffortBiasLegacy As Dictionary(Of String, Double) Implements IBiasValues.TransportTypeEffortBiasLegacy
    <DataMember> Public Property TransportTypeEffortBias As Dictionary(Of TransportType, Double) Implements IBiasValues.TransportTypeEffortBias
    ''' <summary>
    ''' A set ProductLine and the IsForAllProductLines flag are independent members, and this class
    ''' enforces no relation between them.
    ''' </summary>
    <DataMember> Public Property ProductLine As ProductLine Implements IBiasValues.ProductLine
    <DataMember> Public Property IsForAllProductLines As Boolean Implements IBiasValues.IsForAllProductLines

End Class
