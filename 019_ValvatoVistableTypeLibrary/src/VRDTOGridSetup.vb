Imports System.Drawing

''' <summary>
''' This DTO object defines the setup of the 3D Grid
''' </summary>
<Serializable()>
Public Class VRDTOGridSetup
    ''' <summary>
    ''' Size is a System.Drawing.Size, so layout bounds are whole millimeters. As the summary below
    ''' states, 0 means no upper maximum.
    ''' </summary>
    Public Sub New(sizeMillimeters As Size, spacingMillimeters As Single, isVisible As Boolean)
        Me.SizeMillimeters = sizeMillimeters
        Me.SpacingMillimeters = spacingMillimeters
        Me.IsVisible = isVisible
    End Sub

    ''' <summary>
    ''' A default instance has zero size, zero spacing and a hidden grid.
    ''' </summary>
    Public Sub New()

    End Sub
    ''' <summary>
    ''' Maximum sized of the layout in Millimeters or 0 of no upper maximum is reached
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Property SizeMillimeters As Size

    ''' <summary>
    ''' Defines the distance between two grid lines in milimeters
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Property SpacingMillimeters As Single

    ''' <summary>
    ''' Defines whether the grid shall be visible
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Property IsVisible As Boolean


End Class
