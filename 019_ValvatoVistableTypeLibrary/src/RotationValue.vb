''' <summary>
''' The underlying values 0 to 5 follow declaration order and match the step numbers above, so do
''' not reorder members.
''' </summary>
<Runtime.Serialization.DataContract(Name:="Rotation")>
Public Enum RotationValue
    ' Rotates one time with all angles
    ' 0=Initial, 1=180-, ... (2=90+, 3=90-,ix& 4=X90+, 5=X90-)
    ' This is the order, so time step 0 and 1 are around 180 degree other the positive 90x shall first happen
    ' Time step 2 and 3 are for around 90 degree other the negative 90z shall happen as first
    <Runtime.Serialization.EnumMember()> Initial
    <Runtime.Serialization.EnumMember()> X180Minus
    <Runtime.Serialization.EnumMember()> Y90Plus
    <Runtime.Serialization.EnumMember()> Y90Minus
    <Runtime.Serialization.EnumMember()> X90Plus
    <Runtime.Serialization.EnumMember()> X90Minus
End Enum
