' Splits a rectangle into four square sectors that meet at its center, named by corner and
' returned in the order topLeft, bottomLeft, topRight, bottomRight.
Imports System.Windows

Partial Public NotInheritable Class Utilities

#Region "Methods"
    Public Shared Function QuadraticSectors(rect As Rect) As List(Of mySector)
        Dim result As New List(Of mySector)
        Dim width As Single = rect.Width
        Dim height As Single = rect.Height
        Dim topLeftPoint As Point = rect.Location
        Dim edgeLength As Single = 0

        ' For a non-square rect the edge is the longer side, so the sectors reach past the rect. A
        ' 10x4 rect at (0,0) has center (5,2), and its topLeft sector spans (-5,-8) to (5,2). For
        ' a square the edge is half the side, so an 8x8 rect splits into four 4x4 quarters.
        If Not width = height Then
            edgeLength = Math.Max(width, height)
        Else
            edgeLength = width / 2
        End If

        Dim centerPoint As New Point(topLeftPoint.X + width / 2, topLeftPoint.Y + height / 2)

        Dim location As New Point(centerPoint.X - edgeLength, centerPoint.Y - edgeLength)
        ' Rect(Point, Point) normalizes its corners, so the center can be given first for every
        ' sector.
        Dim rectTopLeft As New Rect(centerPoint, location)

        location = New Point(centerPoint.X + edgeLength, centerPoint.Y - edgeLength)
        Dim rectTopRight As New Rect(centerPoint, location)

        location = New Point(centerPoint.X - edgeLength, centerPoint.Y + edgeLength)
        Dim rectBottomLeft As New Rect(centerPoint, location)

        location = New Point(centerPoint.X + edgeLength, centerPoint.Y + edgeLength)
        Dim rectBottomRight As New Rect(centerPoint, location)

        Dim item As New mySector
        item.Rect = rectTopLeft
        item.Name = "topLeft"
        result.Add(item)

        item = New mySector
        item.Rect = rectBottomLeft
        item.Name = "bottomLeft"
        result.Add(item)

        item = New mySector
        item.Rect = rectTopRight
        item.Name = "topRight"
        result.Add(item)

        item = New mySector
        item.Rect = rectBottomRight
        item.Name = "bottomRight"
        result.Add(item)

        Return result
    End Function
#End Region

    Public Class mySector
        Public Property Rect As Rect
        Public Property Name As String

        ''' <summary>
        ''' A new sector starts as Rect.Empty with an empty name until its fields are set.
        ''' </summary>
        Public Sub New()
            Rect = Rect.Empty
            Name = ""
        End Sub
    End Class
End Class
