''' <summary>
''' The contract name MeasureType differs from the type name, and serialized data uses MeasureType.
''' </summary>
<Runtime.Serialization.DataContract(Name:="MeasureType")>
Public Enum MeasurementType
    <Runtime.Serialization.EnumMember()> Horizontal
    <Runtime.Serialization.EnumMember()> Vertical
    <Runtime.Serialization.EnumMember()> Free
    ''' <summary>
    ''' A measure along the line between its two points, neither horizontal nor vertical.
    ''' </summary>
    Aligned = Free
    PARALLEL = Free
End Enum
