Imports System.Collections.Generic
Imports System.Drawing

''' <summary>
''' Holds information about a polyscircular tracking shot recorded in the visualization.
''' </summary>
''' <remarks></remarks>
<Serializable()>
Public Class VRDTOTrackingShot
    ''' <summary>
    ''' List of the points input in mm in X,Y
    ''' </summary>
    ''' <remarks></remarks>
    Property PointsMillimeters As List(Of Point)

    ''' <summary>
    ''' Points use System.Drawing.Point, so X and Y are whole millimeters. A StartZ of Nothing means
    ''' no global Z is given.
    ''' </summary>
    Public Sub New(pointsMillimeters As List(Of Point), startZ As System.Nullable(Of Double))
        Me.PointsMillimeters = pointsMillimeters
        Me.StartZ = startZ
    End Sub

    Public Sub New()

    End Sub
    ''' <summary>
    ''' This defines a global z positions which shall be aplied to all kameramoves in tracking shot
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property StartZ() As System.Nullable(Of Double)
End Class
