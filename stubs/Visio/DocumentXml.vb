' Stand-in for Microsoft.Office.Interop.Visio: the plain XML form this stand-in saves and opens documents in
' (document sheet, masters and pages with their layers and shapes; each cell's formula and result).
Imports System.Runtime.InteropServices

Friend Module DocumentXml
    Friend Sub Save(doc As Document, fileName As String)
        Dim x As New XElement("VisioDocument", SheetXml(doc.DocumentSheet, "DocumentSheet"),
            doc.Masters.List.Select(Function(m) New XElement("Master", New XAttribute("Name", If(m.Name, "")), New XAttribute("Prompt", m.Prompt), New XAttribute("UniqueID", m.UniqueID), New XAttribute("BaseID", m.BaseID), HostXml(m))),
            doc.Pages.List.Select(Function(p) New XElement("Page", New XAttribute("Name", If(p.Name, "")), SheetXml(p.PageSheet, "PageSheet"), HostXml(p))))
        x.Save(fileName)
    End Sub

    Private Function HostXml(h As IShapeHost) As IEnumerable(Of XElement)
        Return h.Layers.List.Select(Function(l) New XElement("Layer", New XAttribute("Name", l.Name), New XAttribute("Visible", l.CellsC(VisCellIndices.visLayerVisible).ResultIU), New XAttribute("Lock", l.CellsC(VisCellIndices.visLayerLock).ResultIU))).
            Concat(h.Shapes.List.Select(Function(s) SheetXml(s, "Shape")))
    End Function

    Private Function SheetXml(s As Shape, tag As String) As XElement
        Return New XElement(tag, New XAttribute("ID", s.ID), New XAttribute("Type", s.Type), New XAttribute("Name", s.Name), New XAttribute("UniqueID", s.StoredGuid),
            New XAttribute("Text", s.Text), New XAttribute("Data1", s.Data1), New XAttribute("Data2", s.Data2), New XAttribute("Data3", s.Data3),
            New XAttribute("OneD", s.OneD), New XAttribute("ForeignType", s.ForeignType), New XAttribute("Master", If(s.Master?.UniqueID, "")),
            New XAttribute("Layers", String.Join(";", s.MemberOf.Select(Function(l) l.Name))),
            s.AllCells.Select(Function(c) New XElement("Cell", New XAttribute("N", c.Name), New XAttribute("F", c.Formula), New XAttribute("V", c.StoredValue.ToString("R", CultureInfo.InvariantCulture)),
                                                        If(c.StoredText Is Nothing, Nothing, New XAttribute("S", c.StoredText)))),
            s.Shapes.List.Select(Function(c) SheetXml(c, "Shape")))
    End Function

    Friend Sub Load(doc As Document, fileName As String)
        Dim x As XElement
        Try
            ' Only files in this stub's XML form load; a real Visio drawing or stencil fails to
            ' parse and becomes the COMException below.
            x = XElement.Load(fileName)
        Catch ex As Exception
            Throw New COMException("File not found or not a document of this stand-in: " & fileName, ex)
        End Try
        ReadSheet(doc.DocumentSheet, x.Element("DocumentSheet"), Nothing)
        For Each mx In x.Elements("Master")
            Dim m As New Master(doc) With {.Name = mx.@Name, .Prompt = If(mx.@Prompt, "")}
            If mx.@UniqueID IsNot Nothing Then m.UniqueID = mx.@UniqueID
            m.BaseID = If(mx.@BaseID, m.UniqueID)
            doc.Masters.List.Add(m)
            ReadHost(m, mx, doc)
        Next
        For Each px In x.Elements("Page")
            Dim p As New Page(doc) With {.Name = px.@Name}
            doc.Pages.List.Add(p)
            ReadSheet(p.PageSheet, px.Element("PageSheet"), Nothing)
            ReadHost(p, px, doc)
        Next
    End Sub

    Private Sub ReadHost(h As IShapeHost, hx As XElement, doc As Document)
        For Each lx In hx.Elements("Layer")
            Dim l = h.Layers.Add(lx.@Name)
            l.CellsC(VisCellIndices.visLayerVisible).ResultIU = CDbl(If(lx.@Visible, "1"))
            l.CellsC(VisCellIndices.visLayerLock).ResultIU = CDbl(If(lx.@Lock, "0"))
        Next
        ReadShapes(h, h.Shapes, hx, doc)
    End Sub

    Private Sub ReadSheet(s As Shape, sx As XElement, doc As Document)
        If sx Is Nothing Then Return
        ' Attributes left out take their defaults, so hand-written documents may be short.
        If sx.@ID IsNot Nothing Then s.ID = CInt(sx.@ID)
        s.StoredGuid = sx.@UniqueID : s.Text = If(sx.@Text, "")
        s.Data1 = If(sx.@Data1, "") : s.Data2 = If(sx.@Data2, "") : s.Data3 = If(sx.@Data3, "")
        s.OneD = CInt(sx.@OneD) : s.ForeignType = CInt(sx.@ForeignType)
        If sx.@Name IsNot Nothing AndAlso sx.@Name <> s.Name Then s.Name = sx.@Name
        If doc IsNot Nothing AndAlso sx.@Master <> "" Then s.Master = doc.Masters.List.FirstOrDefault(Function(m) m.UniqueID = sx.@Master)
        Dim host = TryCast(s.Host, IShapeHost)
        If host IsNot Nothing AndAlso sx.@Layers <> "" Then
            For Each n In sx.@Layers.Split(";"c)
                s.MemberOf.Add(host.Layers.Add(n))
            Next
        End If
        For Each cx In sx.Elements("Cell")
            Dim c = New Cell(s, cx.@N, cx.@F)
            If cx.@V IsNot Nothing Then c.SetStored(Double.Parse(cx.@V, CultureInfo.InvariantCulture), cx.@S)
            s.PutCell(c)
        Next
        ReadShapes(s, s.Shapes, sx, doc)
    End Sub

    ''' <summary>Reads the Shape elements of px into shapes of parent (a page, master or group shape), added to children.</summary>
    Private Sub ReadShapes(parent As Object, children As Shapes, px As XElement, doc As Document)
        For Each childX In px.Elements("Shape")
            Dim child As New Shape(parent, CType(CShort(If(childX.@Type, "3")), VisShapeTypes))
            children.List.Add(child)
            ReadSheet(child, childX, doc)
        Next
    End Sub
End Module
