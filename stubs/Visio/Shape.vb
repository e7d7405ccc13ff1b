' Stand-in for Microsoft.Office.Interop.Visio: a shape (also a page's, a document's or a group's sheet)
' with its cells, user rows, sub-shapes, layer memberships and the plain XForm maths.
Imports System.Runtime.InteropServices

Public Class Shape
    Private ReadOnly _cells As New Dictionary(Of String, Cell)(StringComparer.OrdinalIgnoreCase)
    Private _guid As String = ""
    Private _name As String
    Friend ReadOnly MemberOf As New List(Of Layer)
    Friend _parent As Object
    ''' <summary>Layer names of a clipboard copy, given to its pasted copies.</summary>
    Friend PendingLayers As List(Of String)

    Friend Sub New(parent As Object, type As VisShapeTypes)
        _parent = parent
        Me.Type = type
        Shapes = New Shapes()
        Dim host = TryCast(Me.Host, IShapeHost)
        If host IsNot Nothing AndAlso type <> VisShapeTypes.visTypePage Then ID = host.NextShapeId()
    End Sub

    Public Property ID As Integer
    Public Property Type As Short
    Public Property Text As String = ""
    Public Property Data1 As String = ""
    Public Property Data2 As String = ""
    Public Property Data3 As String = ""
    Public Property OneD As Integer
    Public Property ForeignType As Integer
    ''' <summary>The embedded data of a foreign (OLE, picture) shape, as a byte array.</summary>
    Public Property ForeignData As Byte()
    Public Property Master As Master
    Public ReadOnly Property Shapes As Shapes

    Public Property Name As String
        Get
            Return If(_name, If(Master IsNot Nothing, Master.Name & "." & ID, NameID))
        End Get
        Set(value As String)
            _name = value
        End Set
    End Property

    Public Property NameU As String
        Get
            Return Name
        End Get
        Set(value As String)
            Name = value
        End Set
    End Property

    Public ReadOnly Property NameID As String
        Get
            Return "Sheet." & ID
        End Get
    End Property

    ''' <summary>The page, master or group shape holding this shape.</summary>
    Public ReadOnly Property Parent As Object
        Get
            Return _parent
        End Get
    End Property

    ''' <summary>The page or master at the top of the parent chain (or the document of a document sheet).</summary>
    Friend ReadOnly Property Host As Object
        Get
            Dim p = _parent
            While TypeOf p Is Shape
                p = CType(p, Shape)._parent
            End While
            Return p
        End Get
    End Property

    Public ReadOnly Property ContainingPage As Page
        Get
            Return TryCast(Host, Page)
        End Get
    End Property

    Public ReadOnly Property Document As Document
        Get
            Dim h = Host
            If TypeOf h Is Document Then Return CType(h, Document)
            Return If(TryCast(h, IShapeHost)?.Document, Nothing)
        End Get
    End Property

    Public ReadOnly Property Application As Application
        Get
            Return Document?.Application
        End Get
    End Property

    ''' <summary>The shape's unique ID as "{GUID}"; visGetOrMakeGUID makes one when it has none.</summary>
    Public ReadOnly Property UniqueID(flags As Short) As String
        Get
            If flags = VisUniqueIDArgs.visGetOrMakeGUID AndAlso _guid.Length = 0 Then _guid = "{" & Guid.NewGuid().ToString().ToUpperInvariant() & "}"
            If flags = VisUniqueIDArgs.visDeleteGUID Then _guid = ""
            Return _guid
        End Get
    End Property

    Friend Property StoredGuid As String
        Get
            Return _guid
        End Get
        Set(value As String)
            _guid = If(value, "")
        End Set
    End Property

#Region "Cells"
    Private Shared Function Normalize(name As String) As String
        Return If(name.EndsWith("[1]"), name.Substring(0, name.Length - 3), name)
    End Function

    Private Shared Function IsRowCell(name As String) As Boolean
        Return name.StartsWith("User.", StringComparison.OrdinalIgnoreCase) OrElse name.StartsWith("Prop.", StringComparison.OrdinalIgnoreCase)
    End Function

    Friend Function HasCell(name As String) As Boolean
        Return _cells.ContainsKey(Normalize(name))
    End Function

    Friend ReadOnly Property AllCells As IEnumerable(Of Cell)
        Get
            Return _cells.Values
        End Get
    End Property

    Friend Sub PutCell(c As Cell)
        _cells(c.Name) = c
    End Sub

    ''' <summary>A cell by name; a built-in cell is made on first use, a missing user or custom property row throws.</summary>
    Public ReadOnly Property Cells(localeSpecificCellName As String) As Cell
        Get
            Dim n = Normalize(localeSpecificCellName)
            Dim c As Cell = Nothing
            If _cells.TryGetValue(n, c) Then Return c
            If IsRowCell(n) Then Throw New COMException("Unexpected end of file.", &H86DB08EB)
            Select Case n.ToLowerInvariant()
                Case "width", "height" : c = New Cell(Me, n, "1")
                Case "locpinx" : c = New Cell(Me, n, "Width*0.5")
                Case "locpiny" : c = New Cell(Me, n, "Height*0.5")
                Case "pagewidth" : c = New Cell(Me, n, "8.5")
                Case "pageheight" : c = New Cell(Me, n, "11")
                Case Else : c = New Cell(Me, n)
            End Select
            _cells.Add(n, c)
            Return c
        End Get
    End Property

    Public ReadOnly Property CellsU(universalCellName As String) As Cell
        Get
            Return Cells(universalCellName)
        End Get
    End Property

    ''' <summary>-1 when the cell exists (a user or property row only once added), else 0.</summary>
    Public ReadOnly Property CellExists(localeSpecificCellName As String, fExistsLocally As Short) As Short
        Get
            Return If(HasCell(localeSpecificCellName) OrElse Not IsRowCell(localeSpecificCellName), CShort(-1), CShort(0))
        End Get
    End Property

    Public ReadOnly Property CellsSRC(section As Short, row As Short, column As Short) As Cell
        Get
            Return Cells(SrcName(section, row, column))
        End Get
    End Property

    ''' <summary>Maps a section/row/cell index to the cell's name.</summary>
    Friend Shared Function SrcName(section As Short, row As Short, column As Short) As String
        If section = VisSectionIndices.visSectionObject AndAlso row = VisRowIndices.visRowXFormOut AndAlso column >= 0 AndAlso column <= 6 Then
            Return {"PinX", "PinY", "Width", "Height", "LocPinX", "LocPinY", "Angle"}(column)
        ElseIf section = VisSectionIndices.visSectionCharacter AndAlso column = 7 Then
            Return "Char.Size" & If(row = 0, "", "[" & (row + 1) & "]")
        ElseIf section = VisSectionIndices.visSectionControls Then
            Return "Controls." & If(column = 0, "X", "Y") & (row + 1)
        ElseIf section >= VisSectionIndices.visSectionFirstComponent AndAlso section < VisSectionIndices.visSectionFirstComponent + 100 Then
            Return "Geometry" & (section - 9) & "." & If(column = 0, "X", "Y") & row
        End If
        Return "SRC." & section & "." & row & "." & column
    End Function

    ''' <summary>Rows of a section: a geometry section's row 0 and its vertex rows, or the user/property rows.</summary>
    Public ReadOnly Property RowCount(section As Short) As Short
        Get
            If section >= VisSectionIndices.visSectionFirstComponent AndAlso section < VisSectionIndices.visSectionFirstComponent + 100 Then
                Dim r As Short = 1
                While HasCell(SrcName(section, r, 0))
                    r += 1S
                End While
                Return If(r = 1, 0S, r)
            End If
            Dim prefix = If(section = VisSectionIndices.visSectionUser, "User.", "Prop.")
            Return CShort(_cells.Keys.Where(Function(k) k.StartsWith(prefix, StringComparison.OrdinalIgnoreCase) AndAlso k.IndexOf("."c, prefix.Length) < 0).Count())
        End Get
    End Property

    Public ReadOnly Property Section(index As Short) As Section
        Get
            Return New Section(Me, index)
        End Get
    End Property

    ''' <summary>Adds a user (User.name) or custom property (Prop.name) row; throws when it exists or the name is not a plain word.</summary>
    Public Function AddNamedRow(section As Short, rowName As String, rowTag As Short) As Short
        Dim prefix = If(section = VisSectionIndices.visSectionUser, "User.", "Prop.")
        If Not System.Text.RegularExpressions.Regex.IsMatch(If(rowName, ""), "^[A-Za-z_]\w*$") Then Throw New COMException("Invalid row name.", &H86DB0C23)
        If HasCell(prefix & rowName) Then Throw New COMException("Row already exists.", &H86DB0C22)
        _cells.Add(prefix & rowName, New Cell(Me, prefix & rowName))
        _cells.Add(prefix & rowName & ".Prompt", New Cell(Me, prefix & rowName & ".Prompt"))
        Return CShort(RowCount(section) - 1)
    End Function
#End Region

#Region "Layers"
    Public ReadOnly Property LayerCount As Short
        Get
            Return CShort(MemberOf.Count)
        End Get
    End Property

    Public ReadOnly Property Layer(index As Short) As Layer
        Get
            Return MemberOf(index - 1)
        End Get
    End Property
#End Region

#Region "Geometry"
    ''' <summary>Maps a point of this shape's local coordinates to its parent's.</summary>
    Friend Sub XYToParent(x As Double, y As Double, ByRef px As Double, ByRef py As Double)
        Dim a = Cells("Angle").ResultIU, dx = x - Cells("LocPinX").ResultIU, dy = y - Cells("LocPinY").ResultIU
        px = Cells("PinX").ResultIU + dx * Math.Cos(a) - dy * Math.Sin(a)
        py = Cells("PinY").ResultIU + dx * Math.Sin(a) + dy * Math.Cos(a)
    End Sub

    Public Sub XYToPage(x As Double, y As Double, ByRef xprPage As Double, ByRef yprPage As Double)
        XYToParent(x, y, xprPage, yprPage)
        Dim p = TryCast(_parent, Shape)
        If p IsNot Nothing Then p.XYToPage(xprPage, yprPage, xprPage, yprPage)
    End Sub

    ''' <summary>The page-coordinate box around the shape's four corners.</summary>
    Public Sub BoundingBox(flags As Short, ByRef lpr8Left As Double, ByRef lpr8Bottom As Double, ByRef lpr8Right As Double, ByRef lpr8Top As Double)
        Dim w = Cells("Width").ResultIU, h = Cells("Height").ResultIU
        lpr8Left = Double.MaxValue : lpr8Bottom = Double.MaxValue : lpr8Right = Double.MinValue : lpr8Top = Double.MinValue
        For Each c In {New Double() {0, 0}, New Double() {w, 0}, New Double() {w, h}, New Double() {0, h}}
            Dim x, y As Double
            XYToPage(c(0), c(1), x, y)
            lpr8Left = Math.Min(lpr8Left, x) : lpr8Right = Math.Max(lpr8Right, x)
            lpr8Bottom = Math.Min(lpr8Bottom, y) : lpr8Top = Math.Max(lpr8Top, y)
        Next
    End Sub

    ''' <summary>The page-coordinate box around the shapes' boxes (Double.MaxValue/MinValue bounds when there are none).</summary>
    Friend Shared Sub BoxOf(list As IEnumerable(Of Shape), ByRef l As Double, ByRef b As Double, ByRef r As Double, ByRef t As Double)
        l = Double.MaxValue : b = Double.MaxValue : r = Double.MinValue : t = Double.MinValue
        For Each s In list
            Dim sl, sb, sr, st As Double
            s.BoundingBox(0, sl, sb, sr, st)
            l = Math.Min(l, sl) : b = Math.Min(b, sb) : r = Math.Max(r, sr) : t = Math.Max(t, st)
        Next
    End Sub

    ''' <summary>The geometry path's points in the parent's coordinates.</summary>
    Public ReadOnly Property Paths(index As Short) As Path
        Get
            Return New Path(Me, index, False)
        End Get
    End Property

    ''' <summary>The geometry path's points in the shape's own coordinates.</summary>
    Public ReadOnly Property PathsLocal(index As Short) As Path
        Get
            Return New Path(Me, index, True)
        End Get
    End Property

    ''' <summary>1 when this shape's box contains the other's, 2 when inside it, 4 on overlap, 8 when they touch, else 0.</summary>
    Public Function SpatialRelation(otherShape As Shape, tolerance As Double, flags As Short) As Short
        Dim l1, b1, r1, t1, l2, b2, r2, t2 As Double
        BoundingBox(0, l1, b1, r1, t1)
        otherShape.BoundingBox(0, l2, b2, r2, t2)
        If l2 > r1 + tolerance OrElse l1 > r2 + tolerance OrElse b2 > t1 + tolerance OrElse b1 > t2 + tolerance Then Return 0
        If l1 <= l2 AndAlso b1 <= b2 AndAlso r1 >= r2 AndAlso t1 >= t2 Then Return 1
        If l2 <= l1 AndAlso b2 <= b1 AndAlso r2 >= r1 AndAlso t2 >= t1 Then Return 2
        If l2 >= r1 - tolerance OrElse l1 >= r2 - tolerance OrElse b2 >= t1 - tolerance OrElse b1 >= t2 - tolerance Then Return 8
        Return 4
    End Function
#End Region

    ''' <summary>The shapes of this shape's parent (a group shape, page or master); Nothing for a sheet of no such parent.</summary>
    Private ReadOnly Property Siblings As Shapes
        Get
            Return If(TryCast(_parent, Shape)?.Shapes, TryCast(_parent, IShapeHost)?.Shapes)
        End Get
    End Property

    ''' <summary>The shape's place in its parent's z-order (1 is the back).</summary>
    Public ReadOnly Property Index As Short
        Get
            Dim owner = Siblings
            Return CShort(If(owner Is Nothing, 0, owner.List.IndexOf(Me) + 1))
        End Get
    End Property

    ''' <summary>Moves the shape one step forward in its parent's z-order.</summary>
    Public Sub BringForward()
        Dim owner = Siblings
        Dim i = If(owner Is Nothing, -1, owner.List.IndexOf(Me))
        If i < 0 OrElse i >= owner.List.Count - 1 Then Return
        owner.List(i) = owner.List(i + 1) : owner.List(i + 1) = Me
    End Sub

    ''' <summary>Refits a group's box (Width, Height, pin) to its sub-shapes' corners, which keep their place; other shapes keep theirs.</summary>
    Public Sub UpdateAlignmentBox()
        If Shapes.List.Count = 0 Then Return
        Dim l = Double.MaxValue, b = Double.MaxValue, r = Double.MinValue, t = Double.MinValue
        For Each s In Shapes.List
            Dim w = s.Cells("Width").ResultIU, h = s.Cells("Height").ResultIU
            For Each c In {New Double() {0, 0}, New Double() {w, 0}, New Double() {w, h}, New Double() {0, h}}
                Dim x, y As Double
                s.XYToParent(c(0), c(1), x, y)
                l = Math.Min(l, x) : r = Math.Max(r, x) : b = Math.Min(b, y) : t = Math.Max(t, y)
            Next
        Next
        Dim ox, oy As Double
        XYToParent(l, b, ox, oy)
        Cells("Width").ResultIU = r - l : Cells("Height").ResultIU = t - b
        For Each s In Shapes.List
            s.Cells("PinX").ResultIU -= l : s.Cells("PinY").ResultIU -= b
        Next
        Dim a = Cells("Angle").ResultIU, px = Cells("LocPinX").ResultIU, py = Cells("LocPinY").ResultIU
        Cells("PinX").ResultIU = ox + px * Math.Cos(a) - py * Math.Sin(a)
        Cells("PinY").ResultIU = oy + px * Math.Sin(a) + py * Math.Cos(a)
    End Sub

    ''' <summary>The area enclosed by the first geometry path (its box outline when it has none), in internal units.</summary>
    Public ReadOnly Property AreaIU(Optional fIncludeSubShapes As Boolean = False) As Double
        Get
            Dim p As Double() = Nothing
            PathsLocal(1).Points(0, p)
            Dim a As Double
            For i = 0 To p.Length - 3 Step 2
                a += p(i) * p((i + 3) Mod p.Length) - p((i + 2) Mod p.Length) * p(i + 1)
            Next
            Return Math.Abs(a) / 2
        End Get
    End Property

    ''' <summary>Removes the shape from its parent and from its layers.</summary>
    Public Sub Delete()
        For Each l In MemberOf.ToList()
            l.Remove(Me, 0)
        Next
        Siblings?.List.Remove(Me)
    End Sub

    ''' <summary>Moves the sub-shapes into the group's parent (keeping their place) and deletes the group.</summary>
    Public Sub Ungroup()
        Dim owner = Siblings
        For Each s In Shapes.List.ToList()
            Dim x, y As Double
            XYToParent(s.Cells("PinX").ResultIU, s.Cells("PinY").ResultIU, x, y)
            s.Cells("PinX").ResultIU = x : s.Cells("PinY").ResultIU = y
            s.Cells("Angle").ResultIU = s.Cells("Angle").ResultIU + Cells("Angle").ResultIU
            s._parent = _parent
            owner.List.Add(s)
        Next
        Shapes.List.Clear()
        Delete()
    End Sub

    ''' <summary>Writes a DXF text of the outline (.dwg/.dxf) or a blank image (raster formats).</summary>
    Public Sub Export(fileName As String)
        Exporter.Export(fileName, {Me}, Application)
    End Sub

    ''' <summary>A deep copy under a new parent: cells, texts, sub-shapes and the names of its layers.</summary>
    Friend Function Copy(parent As Object, layerNames As Dictionary(Of Shape, List(Of String))) As Shape
        Dim s As New Shape(parent, CType(Type, VisShapeTypes)) With {.Text = Text, .Data1 = Data1, .Data2 = Data2, .Data3 = Data3, .OneD = OneD, .ForeignType = ForeignType, .Master = Master, ._name = _name}
        For Each c In _cells.Values
            s._cells(c.Name) = c.CopyTo(s)
        Next
        layerNames(s) = If(PendingLayers, MemberOf.Select(Function(l) l.Name).ToList())
        For Each child In Shapes.List
            s.Shapes.List.Add(child.Copy(s, layerNames))
        Next
        Return s
    End Function
End Class

''' <summary>A section of a shape (only its rows' cells are used).</summary>
Public Class Section
    Private ReadOnly _shape As Shape, _index As Short
    Friend Sub New(shape As Shape, index As Short)
        _shape = shape : _index = index
    End Sub
    Public ReadOnly Property Row(index As Short) As Row
        Get
            Return New Row(_shape, _index, index)
        End Get
    End Property
End Class

''' <summary>A row of a section (only its cells are used).</summary>
Public Class Row
    Private ReadOnly _shape As Shape, _section As Short, _index As Short
    Friend Sub New(shape As Shape, section As Short, index As Short)
        _shape = shape : _section = section : _index = index
    End Sub
    Public ReadOnly Property Cell(index As Object) As Cell
        Get
            Return _shape.CellsSRC(_section, _index, CShort(index))
        End Get
    End Property
End Class

''' <summary>A shape's geometry path: the vertices of its geometry section, or its box outline when it has none.</summary>
Public Class Path
    Private ReadOnly _shape As Shape, _index As Short, _local As Boolean
    Friend Sub New(shape As Shape, index As Short, local As Boolean)
        _shape = shape : _index = index : _local = local
    End Sub

    ''' <summary>Fills xyArray with alternating x and y values of the path's points.</summary>
    Public Sub Points(tolerance As Double, ByRef xyArray As Double())
        Dim sec = CShort(VisSectionIndices.visSectionFirstComponent + _index - 1)
        Dim pts As New List(Of Double)
        If _shape.RowCount(sec) > 1 Then
            For r As Short = 1 To CShort(_shape.RowCount(sec) - 1)
                pts.Add(_shape.CellsSRC(sec, r, 0).ResultIU) : pts.Add(_shape.CellsSRC(sec, r, 1).ResultIU)
            Next
        Else
            Dim w = _shape.Cells("Width").ResultIU, h = _shape.Cells("Height").ResultIU
            pts.AddRange({0, 0, w, 0, w, h, 0, h, 0, 0})
        End If
        If Not _local Then
            For i = 0 To pts.Count - 1 Step 2
                _shape.XYToParent(pts(i), pts(i + 1), pts(i), pts(i + 1))
            Next
        End If
        xyArray = pts.ToArray()
    End Sub
End Class
