Imports System.Drawing

''' <summary>
''' This DTO Object shall be used for setting the configured size, color, associated object.
''' </summary>
<Serializable()>
Public Class VRDTOObjectTextProperties
    ''' <summary>
    ''' Leaves SizeMillimeters as an empty Size and ColorRgb as Nothing, so receivers must handle
    ''' both.
    ''' </summary>
    Public Sub New(objectId As Guid, labels As String())
        Me.ObjectId = objectId
        Me.Labels = labels

    End Sub


    ''' <summary>
    ''' SizeMillimeters is a System.Drawing.Size, so only whole millimeters can be expressed.
    ''' </summary>
    Public Sub New(objectId As Guid, labels As String(), sizeMillimeters As Size, colorRgb As Tuple(Of Byte, Byte, Byte))
        Me.ObjectId = objectId
        Me.Labels = labels
        Me.ColorRgb = colorRgb
        Me.SizeMillimeters = sizeMillimeters

    End Sub

    Public Sub New()

    End Sub
    Property ObjectId() As Guid

    Property Labels As String()

    ''' <summary>
    ''' Size of the text in millimeters in real world
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Property SizeMillimeters() As Size
    ''' <summary>
    ''' Color of the text to be rendered
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Property ColorRgb() As Tuple(Of Byte, Byte, Byte)
End Class
