' Wraps the Visio shape that holds the safety area of a layout object and manages its size and
' collision state. PrepareSize stores the current width and length in the layout object's
' OriginalSafetySize and then calls Minimize. RestoreSize later writes that stored size back, so
' it needs PrepareSize to have run for the same layout object. CollidesWithObject compares this
' shape with another object's safety shape through Visio's spatial relation. Setting Collides
' recolours the shape and, when cleared, may minimize it again.
Imports System.Drawing
Imports Microsoft.Office.Interop.Visio
Imports Valvato.Vistable.BasicObjectProperties
Imports Valvato.Vistable.TypeLibrary
Imports Valvato.Vistable.TypeLibrary.LayoutObjectTypes
Imports Valvato.Vistable.TypeLibrary.Primitives
Imports Valvato.Core
Imports Valvato.Vistable.Model
Imports Valvato.Vistable.Models.Core
''' <summary>
''' Safeteprojektion als vollständig dreidimensionales Objekt
''' </summary>
Public Class SafetyObject

#Region "Backing Store"
    Private _shp As Shape = Nothing
    Private _parent As visTABLEBasicObject = Nothing
    Private _collides As Boolean = False
    Private _hasDedicatedShape As Boolean
#End Region

#Region "Konstruktor"
    Public Sub New(shp As Shape, parent As visTABLEBasicObject, hasDedicatedShape As Boolean)
        Shape = shp
        Me.Parent = parent
        Me._hasDedicatedShape = hasDedicatedShape
    End Sub
#End Region

#Region "Interface"

    Public ReadOnly Property HasDedicatedShape As Boolean
        Get
            Return True
        End Get
    End Property

    Public Property Shape As Shape
        Get
            Return Me._shp
        End Get
        Set(value As Shape)
            Me._shp = value
        End Set
    End Property

    ''' <summary>
    ''' Returns True only for Visio spatial relation codes 1, 2 and 4, that is contain, overlap and
    ''' contained-in; touching (8), no relation (0) and a failed call all give False.
    ''' </summary>
    Public Function CollidesWithObject(otherObject As IvisTABLEBasicObject(Of Shape)) As Boolean
        If Shape Is Nothing Then Return False
        If otherObject Is Nothing Then Return False
        If otherObject.SafetyAreaObject.Shape Is Nothing Then Return False
        ' An object whose type is "Unbekannt" and that has no dedicated safety shape is excluded
        ' from collisions, on either side.
        If (Not Me.HasDedicatedShape AndAlso
            Me.Parent.ObjectType = "Unbekannt") OrElse
            (Not otherObject.SafetyAreaObject.HasDedicatedShape AndAlso
            otherObject.ObjectType = "Unbekannt") _
            Then Return False
        ' -1 stays in place when SpatialRelation throws, which the Select maps to False.
        Dim relation As Integer = -1
        Try
            relation = Me.Shape.SpatialRelation(otherObject.SafetyAreaObject.Shape, 0, 0)
        Catch ex As Exception

        End Try
        Select Case relation
            Case 1, 2, 4
                Return True
            Case Else
                Return False
        End Select
    End Function

    Public Property Parent As IVisioVisTABLEBasicObject
        Get
            Return Me._parent
        End Get
        Set(value As IVisioVisTABLEBasicObject)
            Me._parent = value
        End Set
    End Property

    ''' <summary>
    ''' Returns the first sub-shape whose Data2 is blank or "0". If there is none, or there are no
    ''' sub-shapes, it returns the shape passed in.
    ''' </summary>
    Private Function EdgeShape(shp As Shape) As Shape
        Dim result As Shape = shp

        For Each s As Shape In result.Shapes
            Dim o As IVisioVisTABLEBasicObject = New visTABLEBasicObject(s)
            If o.Data2.Trim.Length = 0 OrElse o.Data2 = "0" Then
                Return s
            End If
        Next
        Return result
    End Function

    ''' <summary>
    ''' Stores the size before minimizing; RestoreSize treats these values as millimetres.
    ''' DirectCast throws if lo does not implement IResourceType.
    ''' </summary>
    Public Sub PrepareSize(lo As ILayoutObject)
        If Not (Me._shp Is Nothing) Then
            Dim safetyArea As IVisioVisTABLEBasicObject = New visTABLEBasicObject(Me._shp)
            DirectCast(lo, IResourceType).OriginalSafetySize = New Cartesian3Dimension(safetyArea.Width, safetyArea.Length)
            Minimize()
        End If
    End Sub

    ''' <summary>
    ''' Collapses the safety shape and re-centres its pin. It then resizes the parent's "Flaeche"
    ''' sub-shape to the edge shape. Finally it deletes the safety shape if its box no longer meets
    ''' the edge shape's box. Each step runs only when the parent, its given object, its area shape
    ''' and the safety shape are all set.
    ''' </summary>
    Public Sub Minimize()
        If Not Me.Parent Is Nothing AndAlso Not Me.Parent.GivenObject Is Nothing AndAlso Not Me.Parent.AreaShape Is Nothing Then
            If Not (Me._shp Is Nothing) Then
                ' The listed object types keep their safety shape unchanged.
                Select Case VisTableObjectServiceProvider.visTableObjectType(Me.Parent.GivenObject)
                    Case VistableObjectTypes.UNDEFINED, VistableObjectTypes.UNDEFINED_PACKET, VistableObjectTypes.PACKET, VistableObjectTypes.CIRCLE, VistableObjectTypes.POLYGON, VistableObjectTypes.EXTERNAL
                    Case Else

                        ' Skips the case where the safety shape is the parent object itself or its
                        ' area shape, which would otherwise be shrunk or deleted. visGetOrMakeGUID
                        ' assigns a GUID to a shape that has none.
                        If Me._shp.UniqueID(VisUniqueIDArgs.visGetOrMakeGUID) <> Me.Parent.UID AndAlso Me._shp.UniqueID(VisUniqueIDArgs.visGetOrMakeGUID) <> Me.Parent.AreaShape.UniqueID(VisUniqueIDArgs.visGetOrMakeGUID) Then

                            VistableBasicObjectProperties.SetWidthVisio(Me._shp, 0.00001)
                            VistableBasicObjectProperties.SetHeightVisio(Me._shp, 0.00001)

                            Try
                                Dim pinFormula As String = Me._shp.Cells("pinx").FormulaU
                                ' Pin formulas ending in "Width*k" or "Height*k" with k > 1 are
                                ' recentred. For example, "=Sheet.5!Width*1.2" becomes
                                ' "=Sheet.5!Width*0.5". InStr is 1-based, hence factorStart - 1. The search
                                ' is case-sensitive.
                                Dim factorStart As Integer = InStr(pinFormula, "Width*")
                                If factorStart > 0 Then
                                    ' Parse throws if anything follows the number, for example
                                    ' ")", and the Catch then leaves this formula unchanged. A
                                    ' failure on PinX also skips the PinY step.
                                    If Double.Parse(pinFormula.Substring(factorStart - 1 + Len("width*")), System.Globalization.CultureInfo.InvariantCulture) > 1 Then
                                        pinFormula = Microsoft.VisualBasic.Left(pinFormula, factorStart - 1)
                                        pinFormula += "Width*0.5"
                                        Me._shp.Cells("pinx").FormulaU = pinFormula
                                    End If
                                End If
                                pinFormula = Me._shp.Cells("piny").FormulaU
                                factorStart = InStr(pinFormula, "Height*")
                                If factorStart > 0 Then
                                    If Double.Parse(pinFormula.Substring(factorStart - 1 + Len("height*")), System.Globalization.CultureInfo.InvariantCulture) > 1 Then
                                        pinFormula = Microsoft.VisualBasic.Left(pinFormula, factorStart - 1)
                                        pinFormula += "Height*0.5"
                                        Me._shp.Cells("piny").FormulaU = pinFormula
                                    End If
                                End If
                            Catch ex As Exception

                            End Try

                            ' The edge shape comes from the parent's own Visio shape, not from the
                            ' safety shape.
                            Dim edgeSafetyShape As Shape = Me.EdgeShape(Me._parent.VisioShape)

                            Try
                                ' Visio collections are 1-based; sub-shape 1 is tried first and
                                ' sub-shape 3 second, and at least three sub-shapes are required.
                                ' Errors leave the sizes as they were.
                                If Me.Parent.GivenObject.Shapes.Count >= 3 Then
                                    If Me.Parent.GivenObject.Shapes(1).Data2 = "Flaeche" Then
                                        VistableBasicObjectProperties.SetWidthVisio(Me.Parent.GivenObject.Shapes(1), edgeSafetyShape.Cells("width").ResultIU)
                                        VistableBasicObjectProperties.SetHeightVisio(Me.Parent.GivenObject.Shapes(1), edgeSafetyShape.Cells("height").ResultIU)
                                    ElseIf Me.Parent.GivenObject.Shapes(3).Data2 = "Flaeche" Then
                                        VistableBasicObjectProperties.SetWidthVisio(Me.Parent.GivenObject.Shapes(3), edgeSafetyShape.Cells("width").ResultIU)
                                        VistableBasicObjectProperties.SetHeightVisio(Me.Parent.GivenObject.Shapes(3), edgeSafetyShape.Cells("height").ResultIU)
                                    End If
                                End If
                            Catch ex As Exception

                            End Try

                            ' The alignment box is refreshed so that the bounding boxes read below
                            ' reflect the resizing done above.
                            Me.Parent.GivenObject.UpdateAlignmentBox()
                            Dim left As Double
                            Dim bottom As Double
                            Dim right As Double
                            Dim top As Double
                            edgeSafetyShape.BoundingBox(VisBoundingBoxArgs.visBBoxUprightWH Or VisBoundingBoxArgs.visBBoxDrawingCoords, left, bottom, right, top)
                            ' Visio's y axis points up, so the rectangle is built from the
                            ' bottom-left corner with a positive height; IntersectsWith then works
                            ' as a plain axis-aligned overlap test. Example: left 0, bottom 0,
                            ' right 10, top 5 gives the rectangle (0, 0, 10×5).
                            Dim boxEdgeShape As New RectangleF(New PointF(CSng(left), CSng(bottom)), New SizeF(CSng(right - left), CSng(top - bottom)))

                            Me._shp.BoundingBox(VisBoundingBoxArgs.visBBoxUprightWH Or VisBoundingBoxArgs.visBBoxDrawingCoords, left, bottom, right, top)
                            Dim boxSafetyShape As New RectangleF(New PointF(CSng(left), CSng(bottom)), New SizeF(CSng(right - left), CSng(top - bottom)))

                            ' Example: the collapsed safety shape sits near (20, 2) and the edge
                            ' box spans x 0..10, so there is no overlap and the safety shape is
                            ' deleted.
                            If Not boxSafetyShape.IntersectsWith(boxEdgeShape) Then
                                Try
                                    Me._shp.Delete()
                                    Me.Parent.GivenObject.UpdateAlignmentBox()
                                Catch ex As Exception

                                End Try
                            End If


                        End If
                End Select

            End If
        End If



    End Sub

    ''' <summary>
    ''' Applies the same type and identity filters as Minimize, so it affects the same shapes. It
    ''' restores only width and height; pin formulas changed by Minimize stay as they are.
    ''' </summary>
    Public Sub RestoreSize(lo As ILayoutObject)
        Select Case VisTableObjectServiceProvider.visTableObjectType(Me.Parent.GivenObject)
            Case VistableObjectTypes.UNDEFINED, VistableObjectTypes.UNDEFINED_PACKET, VistableObjectTypes.PACKET, VistableObjectTypes.CIRCLE, VistableObjectTypes.POLYGON, VistableObjectTypes.EXTERNAL
            Case Else
                If Me._shp.UniqueID(VisUniqueIDArgs.visGetOrMakeGUID) <> Me.Parent.UID AndAlso
                    Me._shp.UniqueID(VisUniqueIDArgs.visGetOrMakeGUID) <> Me.Parent.AreaShape.UniqueID(VisUniqueIDArgs.visGetOrMakeGUID) Then

                    Dim originalSize As Cartesian3Dimension = DirectCast(lo, IResourceType).OriginalSafetySize
                    Me._shp.CellsSRC(VisSectionIndices.visSectionObject, VisRowIndices.visRowXFormOut, VisCellIndices.visXFormWidth).ResultIU =
                        Units.MmToInternal(originalSize.Width)
                    Me._shp.CellsSRC(VisSectionIndices.visSectionObject, VisRowIndices.visRowXFormOut, VisCellIndices.visXFormHeight).ResultIU =
                        Units.MmToInternal(originalSize.Length)
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Default indexed property: the getter ignores originalColor, and the setter uses it only when
    ''' clearing the collision.
    ''' </summary>
    Default Public Property Collides(originalColor As String) As Boolean
        Get
            Return Me._collides
        End Get
        Set(value As Boolean)
            Me._collides = value
            If value Then
                VisTableObjectServiceProvider.Color(Me._shp) = New VistableColour(VistableColorServiceProvider.BasicColor(VistableColorServiceProvider.BasicColorsConstants.RGB_ORANGE))
            Else
                VisTableObjectServiceProvider.Color(Me._shp) = New VistableColour(originalColor)
                ' Minimize runs again only when the service resolves this shape to a different
                ' safety-area shape object.
                If VisTableObjectServiceProvider.SafetyAreaObject(Me._shp).Shape IsNot Me._shp Then Me.Minimize()
            End If
        End Set
    End Property
#End Region


End Class
