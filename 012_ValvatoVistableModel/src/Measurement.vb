Imports System.Runtime.Serialization
Imports Valvato.Vistable.TypeLibrary
Imports Valvato.Vistable.TypeLibrary.Primitives
Imports Valvato.Vistable.TypeLibrary.LayoutObjectTypes

''' <summary>
''' Class representing Measurements (PermanentMeasures - from basic type "Edges")
''' </summary>
<DataContract(IsReference:=True)>
<KnownType(GetType(LayoutObjectBase))>
Public Class Measurement : Inherits LayoutObjectBase : Implements IMeasurement


    ''' <summary>
    ''' ReferenceGuid, TargetGuid and Type are auto-properties without DataMember, so the data
    ''' contract does not serialize them. None of them is read from or written to a proxy.
    ''' </summary>
    Sub New(Optional proxy As IEngineProxy = Nothing)
        MyBase.New(proxy)
    End Sub

    Sub New(id As Guid, Optional proxy As IEngineProxy = Nothing)
        ' New measurements get the type string "PermanentMeasure". The guids are not checked
        ' against existing objects.
        MyBase.New(id, "PermanentMeasure", proxy)
    End Sub

    ''' <summary>
    ''' Gets or sets the ID of the Reference-Shape for the Measurement
    ''' </summary>
    ''' <value>Required: Guid value of an object in the same vistable</value>
    ''' <returns>Returns the Guid of the Shape which acts as the Reference-Object for the measurement</returns>
    ''' <remarks></remarks>
    Public Property ReferenceGuid As Guid Implements IMeasurement.ReferenceGuid

    ''' <summary>
    ''' Gets or sets the ID of the Target-Shape for the Measurement
    ''' </summary>
    ''' <value>Required: Guid value of an object in the same vistable</value>
    ''' <returns>Returns the Guid of the Shape which
    ''' is used as the actual object which is compared to the measurement
    ''' </returns>
    ''' <remarks></remarks>
    Public Property TargetGuid As Guid Implements IMeasurement.TargetGuid

    ''' <summary>
    ''' Gets or sets the Type of the Measurement
    ''' </summary>
    ''' <returns>Returns the current Measurement type</returns>
    ''' <remarks></remarks>
    Public Property Type As MeasurementType Implements IMeasurement.Type

End Class
