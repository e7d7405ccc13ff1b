' Stand-in for Microsoft.Office.Interop.Visio: exports. Drawing formats (.dwg, .dxf) get a plain ASCII DXF
' of the shapes' outlines (a block per master of the page's document, or of the shape's own master, inserted at each
' shape's place, named as a DWG name: letters, digits, $, - and _ only, others turned to _, at most 31 characters);
' raster formats a blank image.
Imports System.Drawing

Friend Module Exporter
    Friend Sub Export(fileName As String, shapes As IEnumerable(Of Shape), app As Application, Optional masters As IEnumerable(Of Master) = Nothing)
        Dim ext = IO.Path.GetExtension(fileName).ToLowerInvariant()
        Select Case ext
            Case ".dwg", ".dxf" : IO.File.WriteAllText(fileName, Dxf(shapes.ToList(), If(masters, shapes.Where(Function(s) s.Master IsNot Nothing).Select(Function(s) s.Master))))
            Case ".png", ".jpg", ".jpeg", ".bmp", ".gif", ".tif", ".tiff" : Raster(fileName, ext, shapes.ToList(), app)
            ' Formats that Visio can export, such as .svg or .pdf, throw here.
            Case Else : Throw New NotSupportedException("Export format " & ext)
        End Select
    End Sub

    Private Function Dxf(shapes As List(Of Shape), masters As IEnumerable(Of Master)) As String
        Dim sb As New System.Text.StringBuilder()
        Dim pair = Sub(code As Integer, value As Object) sb.Append(code).Append(vbLf).Append(Convert.ToString(value, CultureInfo.InvariantCulture)).Append(vbLf)
        Dim outline = Sub(s As Shape, toPage As Boolean)
                          Dim w = s.Cells("Width").ResultIU, h = s.Cells("Height").ResultIU
                          Dim pts = {New Double() {0, 0}, New Double() {w, 0}, New Double() {w, h}, New Double() {0, h}}.Select(Function(p)
                                                                                                                                   Dim x = p(0), y = p(1)
                                                                                                                                   If toPage Then s.XYToPage(p(0), p(1), x, y)
                                                                                                                                   Return New Double() {x, y}
                                                                                                                               End Function).ToArray()
                          For i = 0 To 3
                              pair(0, "LINE") : pair(8, If(s.LayerCount > 0, s.Layer(1).Name, "0"))
                              pair(10, pts(i)(0)) : pair(20, pts(i)(1)) : pair(30, 0)
                              pair(11, pts((i + 1) Mod 4)(0)) : pair(21, pts((i + 1) Mod 4)(1)) : pair(31, 0)
                          Next
                      End Sub
        pair(0, "SECTION") : pair(2, "BLOCKS")
        For Each g In masters.GroupBy(Function(m) m.Name)
            pair(0, "BLOCK") : pair(2, BlockName(g.Key)) : pair(70, 0) : pair(10, 0) : pair(20, 0) : pair(30, 0)
            g.First().Shapes.List.ForEach(Sub(s) outline(s, False))
            pair(0, "ENDBLK")
        Next
        pair(0, "ENDSEC") : pair(0, "SECTION") : pair(2, "ENTITIES")
        For Each s In shapes
            If s.Master Is Nothing Then
                outline(s, True)
            Else
                Dim x, y As Double
                s.XYToPage(0, 0, x, y)
                pair(0, "INSERT") : pair(2, BlockName(s.Master.Name)) : pair(8, If(s.LayerCount > 0, s.Layer(1).Name, "0"))
                pair(10, x) : pair(20, y) : pair(30, 0) : pair(50, s.Cells("Angle").ResultIU * 180 / Math.PI)
            End If
        Next
        pair(0, "ENDSEC") : pair(0, "EOF")
        Return sb.ToString()
    End Function

    ''' <summary>A master's name as a DWG block name: "{12B0A186-F406-…}" gives "_12B0A186-F406-…" cut at 31 characters.</summary>
    Private Function BlockName(name As String) As String
        Return New String(name.Select(Function(c) If(Char.IsLetterOrDigit(c) OrElse "$-_".Contains(c), c, "_"c)).Take(31).ToArray())
    End Function

    Private Sub Raster(fileName As String, ext As String, shapes As List(Of Shape), app As Application)
        Dim w = app?.Settings.RasterWidth, h = app?.Settings.RasterHeight
        If Not w > 0 OrElse Not h > 0 Then
            Dim l = 0.0, b = 0.0, r = 0.0, t = 0.0
            If shapes.Count > 0 Then Shape.BoxOf(shapes, l, b, r, t)
            w = (r - l) * 96 : h = (t - b) * 96
        End If
        Using bmp As New Bitmap(Math.Max(1, CInt(w)), Math.Max(1, CInt(h)))
            Using gr = Graphics.FromImage(bmp)
                gr.Clear(Drawing.Color.White)
            End Using
            Dim fmt = If(ext = ".png", Imaging.ImageFormat.Png, If(ext = ".bmp", Imaging.ImageFormat.Bmp, If(ext = ".gif", Imaging.ImageFormat.Gif,
                      If(ext.StartsWith(".tif"), Imaging.ImageFormat.Tiff, Imaging.ImageFormat.Jpeg))))
            ' RasterExportQuality is never applied, so JPEG files are saved at the library's
            ' default quality rather than the setting Visio would use.
            bmp.Save(fileName, fmt)
        End Using
    End Sub
End Module
