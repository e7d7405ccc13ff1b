' Holds one flow in 3D space as a plain data record: its identity, intensity, colour, start and
' end positions in millimetres and two length values, with no checks or derived values.
Imports Valvato.Vistable.TypeLibrary.ExtensionsFor3D

<Serializable()>
Public Class Flow3D

    Public Property FlowId As Guid
    Public Property Intensity As Single
    Public Property ColorRgb As Tuple(Of Byte, Byte, Byte)
    Public Property BeginMillimeters As Position
    Public Property EndMillimeters As Position
    Public Property LengthIncludingUserDefinedDistanceMillimeters As Integer
    Public Property CalculatedLengthMillimeters As Integer

    ''' <summary>
    ''' Stores each argument unchanged. The length parameter shares its property's name and shadows
    ''' it, so only the Me qualifier sends the value to the property instead of back onto the
    ''' parameter.
    ''' </summary>
    Public Sub New(ByVal flowId As Guid, ByVal intensity As Single, ByVal colorRgb As Tuple(Of Byte, Byte, Byte), ByVal beginMillimeters As Position, ByVal endMillimeters As Position,
                   LengthIncludingUserDefinedDistanceMillimeters As Integer, calculatedlengthMillimeters As Integer)
        Me.FlowId = flowId
        Me.Intensity = intensity
        Me.ColorRgb = colorRgb
        Me.BeginMillimeters = beginMillimeters
        Me.EndMillimeters = endMillimeters
        Me.LengthIncludingUserDefinedDistanceMillimeters = LengthIncludingUserDefinedDistanceMillimeters
        Me.CalculatedLengthMillimeters = calculatedlengthMillimeters
    End Sub

    ''' <summary>
    ''' Leaves every property at its default (empty Guid, zero, Nothing), for code that creates an
    ''' instance first and sets its properties afterwards.
    ''' </summary>
    Public Sub New()
    End Sub

End Class
