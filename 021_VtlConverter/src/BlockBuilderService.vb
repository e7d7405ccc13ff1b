' Builds Eyeshot blocks and measures their extents. GetBlockSizeMeters filters a block's entities,
' regenerates any that lack a bounding box with one shared RegenParams, and returns the combined
' size along with its midpoint. GetTextBlock normalizes line breaks through PrepareText, then
' wraps a shifted multiline text in a new named block whose color comes from its parent.
Imports devDept.Eyeshot
Imports devDept.Eyeshot.Entities
Imports devDept.Geometry

Public Class BlockBuilderService
    Public Sub New()
    End Sub
    Public Const SafetyAreaLayerName As String = "VALVATO_VISTABLE_SAFETY"
    ''' <summary>
    ''' Shared by all instances; it is created on the first GetRegenParams call with that call's
    ''' model and reused afterwards, even when a different model is passed.
    ''' </summary>
    Private Shared _rp As RegenParams = Nothing
    Public Function GetBlockSizeMeters(model As devDept.Eyeshot.Model, block As Block, ByRef midPoint As Point3D, Optional ignoreSALayer As Boolean = True) As Size3D
        Dim outMin As New Point3D, outMax As New Point3D
        Dim items As New List(Of Entity)
        If ignoreSALayer Then
            ' The prefix test ignores case, so any layer whose name starts with the constant is
            ' skipped.
            items.AddRange(block.Entities.Where(Function(ent) If(ent.LayerName.ToLowerInvariant.StartsWith(SafetyAreaLayerName.ToLowerInvariant), False, True)))
        Else
            items.AddRange(block.Entities)
        End If
        items.RemoveAll(Function(e) TypeOf e Is Attribute)
        ' With nothing left, a default Size3D is returned and midPoint is not assigned.
        If items.Count = 0 Then Return New Size3D
        Dim rp As RegenParams = GetRegenParams(model)
        ' Only entities without a bounding box are regenerated, so ComputeMinMax has extents for
        ' each one.
        For Each item As Entity In items.Where(Function(e) e.BoxMin Is Nothing)
            item.Regen(rp)
        Next
        UtilityEx.ComputeMinMax(items, outMin, outMax)
        Dim sz As New Size3D(outMin, outMax)
        ' With min (0,0,0) and max (4,2,0), midPoint becomes (2,1,0).
        midPoint = outMin + sz / 2.0
        Return sz
    End Function
    Private Shared ReadOnly Property GetRegenParams(model As devDept.Eyeshot.Model) As RegenParams
        Get
            If _rp Is Nothing Then _rp = New RegenParams(1.0, model)
            Return _rp
        End Get
    End Property
    Private Function PrepareText(ByRef text As String) As Integer
        text = text.Replace(vbCr, "")
        text = text.Replace(vbLf, System.Environment.NewLine)
        text = text.Replace(vbCrLf, System.Environment.NewLine)
        If text.Trim.Length >= System.Environment.NewLine.Length Then
            Dim le As String = Microsoft.VisualBasic.Right(text, System.Environment.NewLine.Length)
            If le <> System.Environment.NewLine Then
                text &= System.Environment.NewLine
            End If
        End If
        ' For "a", LF, "b", a newline is appended first, so the split gives three parts and a
        ' count of 2; that added newline is then removed again.
        Dim lineCount As Integer = text.Split(System.Environment.NewLine).Length - 1
        If lineCount < 1 Then lineCount = 1
        If text.Trim.Length >= System.Environment.NewLine.Length Then
            Dim le As String = Microsoft.VisualBasic.Right(text, System.Environment.NewLine.Length)
            If le = System.Environment.NewLine Then
                text = Microsoft.VisualBasic.Left(text, text.Length - System.Environment.NewLine.Length)
            End If
        End If
        Return lineCount
    End Function
    Public Function GetTextBlock(blockName As String, text As String, widthMillimeters As Integer, color As System.Drawing.Color, fontSize As Double, vpl As Model) As Block
        PrepareText(text)
        Dim t As New MultilineText(Plane.XY, text, widthMillimeters, fontSize, fontSize / 0.75)
        t.Regen(New RegenParams(0, vpl))
        ' Uses BoxSize computed by the Regen above to shift left by half the width and up by half
        ' the height.
        t.Translate(-t.BoxSize.X / 2, t.BoxSize.Y / 2, 0)
        t.ColorMethod = colorMethodType.byParent
        Dim blk As New Block(blockName)
        blk.Entities.Add(t)
        Return blk
    End Function

    Public NotInheritable Class BlockNames
        Public Const Area As String = "area-2E75030A-6C30-4E15-B6D1-AC68890E8A1B"
        Public Const Dummy As String = "dummy-2E75030A-6C30-4E15-B6D1-AC68890E8A1B"
        Public Const Ellipse As String = "ellipse-2E75030A-6C30-4E15-B6D1-AC68890E8A1B"
    End Class

End Class
