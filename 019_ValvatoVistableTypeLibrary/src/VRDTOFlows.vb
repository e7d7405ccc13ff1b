Imports System.Collections.Generic

''' <summary>
''' This DTO object holds the filtered flow elements which shall be drawn
''' </summary>
<Serializable()>
Public Class VRDTOFlows
    ''' <summary>
    ''' The argument order differs from the property order, so pass arguments by name to avoid
    ''' swapping the several Single values.
    ''' </summary>
    Public Sub New(filteredFlows As List(Of Flow3D), maxDiameterMillimeters2D As Single, selectedProductFamily As String, selectedProductFamilyColor As Tuple(Of Byte, Byte, Byte), maxIntensOfAllFlows As Single, maxEffortOfAllFlows As Single, maxLengthOfAllFlowsMillimeters As Single)
        Me.FilteredFlows = filteredFlows
        Me.SelectedProductFamily = selectedProductFamily
        Me.MaxDiameterMillimeters2D = maxDiameterMillimeters2D
        Me.MaxIntensOfAllFlows = maxIntensOfAllFlows
        Me.MaxEffortOfAllFlows = maxEffortOfAllFlows
        Me.SelectedProductFamilyColor = selectedProductFamilyColor
        Me.MaxLengthOfAllFlowsMillimeters = maxLengthOfAllFlowsMillimeters
    End Sub

    Public Sub New()

    End Sub
    ''' <summary>
    ''' The filtered flows elements which shall be drawn
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Property FilteredFlows As List(Of Flow3D)

    ''' <summary>
    ''' The maxima are passed in by the caller and are not computed from FilteredFlows here.
    ''' </summary>
    Property MaxDiameterMillimeters2D As Single

    Property SelectedProductFamily As String

    Property MaxIntensOfAllFlows As Single

    Property MaxEffortOfAllFlows As Single

    Property MaxLengthOfAllFlowsMillimeters As Single

    ''' <summary>
    ''' The colour is given as red, green and blue bytes, like VRDTOObjectTextProperties.ColorRgb.
    ''' </summary>
    Property SelectedProductFamilyColor As Tuple(Of Byte, Byte, Byte)
End Class
