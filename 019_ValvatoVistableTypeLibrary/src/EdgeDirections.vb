''' <summary>
''' Values serialize by member name, so renaming a member breaks stored data.
''' </summary>
<Runtime.Serialization.DataContract(Name:="EdgeDirections")>
Public Enum EdgeDirections
    <Runtime.Serialization.EnumMember()> FromTo
    <Runtime.Serialization.EnumMember()> Reverse
    <Runtime.Serialization.EnumMember()> Both
    ''' <summary>
    ''' One way only, Source to Sink.
    ''' </summary>
    NONE = FromTo
    BOTH_DIRECTIONS = Both
End Enum
