' Stand-in for Microsoft.Office.Interop.Visio: pages and masters holding shapes and layers, with
' Drop (copying a master's shapes), selections, paste, GetResults and export.
Imports System.Runtime.InteropServices

''' <summary>The page's interface as the PIA names it (021 casts a page to it to create a selection).</summary>
Public Interface IVPage
    Function CreateSelection(selType As VisSelectionTypes, Optional iterationMode As VisSelectMode = VisSelectMode.visSelModeSkipSuper, Optional data As Object = Nothing) As Selection
End Interface

Public Class Page
    Implements IShapeHost, IVPage
    Private _lastId As Integer

    Friend Sub New(doc As Document)
        Document = doc
        Shapes = New Shapes()
        Layers = New Layers(Me)
        PageSheet = New Shape(Me, VisShapeTypes.visTypePage)
    End Sub

    Public ReadOnly Property Document As Document Implements IShapeHost.Document
    Public ReadOnly Property Shapes As Shapes Implements IShapeHost.Shapes
    Public ReadOnly Property Layers As Layers Implements IShapeHost.Layers
    Public ReadOnly Property PageSheet As Shape
    Public Property AutoSize As Boolean
    Public Property Name As String
    Public Property NameU As String
        Get
            Return Name
        End Get
        Set(value As String)
            Name = value
        End Set
    End Property

    Public ReadOnly Property Application As Application
        Get
            Return Document.Application
        End Get
    End Property

    Public ReadOnly Property Index As Short
        Get
            Return CShort(Document.Pages.List.IndexOf(Me) + 1)
        End Get
    End Property

    Public ReadOnly Property ID As Integer
        Get
            Return Index - 1
        End Get
    End Property

    Friend Function NextShapeId() As Integer Implements IShapeHost.NextShapeId
        Return Shapes.NextId(Shapes, _lastId)
    End Function

    ''' <summary>Drops a copy of a master (as the document's local master) or of a shape; its pin goes to (x, y).</summary>
    Public Function Drop(objectToDrop As Object, xPos As Double, yPos As Double) As Shape
        Dim m = TryCast(objectToDrop, Master)
        Return Master.PlaceCopy(Me, If(m IsNot Nothing, Document.Masters.Local(m), objectToDrop), xPos, yPos)
    End Function

    ''' <summary>Pastes copies of the application's clipboard shapes, in place.</summary>
    Public Sub Paste(Optional flags As Object = Nothing)
        Dim names As New Dictionary(Of Shape, List(Of String))
        For Each s In Application.Clipboard
            Shapes.List.Add(s.Copy(Me, names))
        Next
        Layers.Attach(names)
    End Sub

    ''' <summary>An empty selection, all top-level shapes, or the shapes on the layer named in Data.</summary>
    Public Function CreateSelection(selType As VisSelectionTypes, Optional iterationMode As VisSelectMode = VisSelectMode.visSelModeSkipSuper, Optional data As Object = Nothing) As Selection Implements IVPage.CreateSelection
        Dim sel As New Selection(Me)
        Select Case selType
            Case VisSelectionTypes.visSelTypeAll
                sel.List.AddRange(Shapes.List)
            Case VisSelectionTypes.visSelTypeByLayer
                sel.List.AddRange(Shapes.All(Shapes.List).Where(Function(s) s.MemberOf.Any(Function(l) String.Equals(l.Name, CStr(data), StringComparison.OrdinalIgnoreCase))))
        End Select
        Return sel
    End Function

    ''' <summary>Results of cells given as (shape ID, section, row, cell) quadruples, in internal units or millimetres.</summary>
    Public Sub GetResults(srcStream As Short(), flags As Short, unitsNamesOrCodes As Object(), ByRef resultArray As Object())
        Dim n = srcStream.Length \ 4
        Dim res(n - 1) As Object
        For i = 0 To n - 1
            Dim id = srcStream(4 * i)
            Dim s = Shapes.All(Shapes.List).First(Function(x) x.ID = id)
            Dim v = s.CellsSRC(srcStream(4 * i + 1), srcStream(4 * i + 2), srcStream(4 * i + 3)).ResultIU
            Dim u = If(unitsNamesOrCodes IsNot Nothing AndAlso i < unitsNamesOrCodes.Length, unitsNamesOrCodes(i), Nothing)
            res(i) = If(u IsNot Nothing AndAlso IsNumeric(u) AndAlso CInt(u) = VisUnitCodes.visMillimeters, v * 25.4, v)
        Next
        resultArray = res
    End Sub

    ''' <summary>Sets the page size to the box around its shapes.</summary>
    Public Sub ResizeToFitContents()
        Dim l, b, r, t As Double
        Shape.BoxOf(Shapes.List, l, b, r, t)
        If Shapes.List.Count = 0 Then Return
        PageSheet.Cells("PageWidth").ResultIU = r - l : PageSheet.Cells("PageHeight").ResultIU = t - b
    End Sub

    ''' <summary>Writes a DXF text of the shapes' outlines and the document's masters (.dwg/.dxf) or a blank image (raster formats).</summary>
    Public Sub Export(fileName As String)
        Exporter.Export(fileName, Shapes.List, Application, Document.Masters.List)
    End Sub
End Class

Public Class Master
    Implements IShapeHost
    Private _lastId As Integer
    Private _guid As String = "{" & Guid.NewGuid().ToString().ToUpperInvariant() & "}"

    Friend Sub New(doc As Document)
        Document = doc
        Shapes = New Shapes()
        Layers = New Layers(Me)
        BaseID = _guid
    End Sub

    Public ReadOnly Property Document As Document Implements IShapeHost.Document
    Public ReadOnly Property Shapes As Shapes Implements IShapeHost.Shapes
    Public ReadOnly Property Layers As Layers Implements IShapeHost.Layers
    Public Property Name As String
    Public Property NameU As String
        Get
            Return Name
        End Get
        Set(value As String)
            Name = value
        End Set
    End Property
    Friend Property BaseID As String
    ''' <summary>The master's prompt (its description in the stencil).</summary>
    Public Property Prompt As String = ""

    ''' <summary>Masters are numbered from 1 in their document.</summary>
    Public ReadOnly Property ID As Integer
        Get
            Return Index
        End Get
    End Property

    Public Property UniqueID As String
        Get
            Return _guid
        End Get
        Friend Set(value As String)
            _guid = value
        End Set
    End Property

    Public ReadOnly Property Application As Application
        Get
            Return Document.Application
        End Get
    End Property

    Public ReadOnly Property Index As Short
        Get
            Return CShort(Document.Masters.List.IndexOf(Me) + 1)
        End Get
    End Property

    Friend Function NextShapeId() As Integer Implements IShapeHost.NextShapeId
        Return Shapes.NextId(Shapes, _lastId)
    End Function

    ''' <summary>Copies a shape, or a master's shapes (grouped when more than one), into a page or master; its pin goes to (xPos, yPos).</summary>
    Friend Shared Function PlaceCopy(host As IShapeHost, objectToDrop As Object, xPos As Double, yPos As Double) As Shape
        Dim names As New Dictionary(Of Shape, List(Of String))
        Dim m = TryCast(objectToDrop, Master), result As Shape
        If m Is Nothing Then
            result = CType(objectToDrop, Shape).Copy(host, names)
            host.Shapes.List.Add(result)
        ElseIf m.Shapes.List.Count = 1 Then
            result = m.Shapes.List(0).Copy(host, names)
            host.Shapes.List.Add(result)
        Else
            Dim copies = m.Shapes.List.Select(Function(s) s.Copy(host, names)).ToList()
            host.Shapes.List.AddRange(copies)
            result = Selection.MakeGroup(host, copies)
        End If
        If m IsNot Nothing Then
            For Each s In Shapes.All({result})
                s.Master = m
            Next
        End If
        host.Layers.Attach(names)
        result.Cells("PinX").ResultIU = xPos : result.Cells("PinY").ResultIU = yPos
        Return result
    End Function
End Class

Public Class Selection
    Implements IEnumerable
    Friend ReadOnly List As New List(Of Shape)

    Friend Sub New(page As Page)
        ContainingPage = page
    End Sub

    Public ReadOnly Property ContainingPage As Page

    Public ReadOnly Property Application As Application
        Get
            Return ContainingPage.Application
        End Get
    End Property

    Public ReadOnly Property Count As Integer
        Get
            Return List.Count
        End Get
    End Property

    Default Public ReadOnly Property Item(index As Integer) As Shape
        Get
            Return List(index - 1)
        End Get
    End Property

    ''' <summary>The IDs of the selected shapes.</summary>
    Public Sub GetIDs(ByRef idArray As Integer())
        idArray = List.Select(Function(s) s.ID).ToArray()
    End Sub

    Public Sub [Select](sheetObject As Shape, selectAction As Short)
        If selectAction = VisSelectArgs.visDeselect Then
            List.Remove(sheetObject)
        ElseIf Not List.Contains(sheetObject) Then
            List.Add(sheetObject)
        End If
    End Sub

    ''' <summary>Puts copies of the selected shapes on the application's clipboard.</summary>
    Public Sub Copy(Optional flags As Object = Nothing)
        Dim names As New Dictionary(Of Shape, List(Of String))
        Application.Clipboard.Clear()
        For Each s In List
            Application.Clipboard.Add(s.Copy(Nothing, names))
        Next
        For Each kv In names
            kv.Key.PendingLayers = kv.Value
        Next
    End Sub

    ''' <summary>Groups the selected shapes into a new group shape sized to their box.</summary>
    Public Function Group() As Shape
        Return MakeGroup(ContainingPage, List)
    End Function

    Friend Shared Function MakeGroup(host As IShapeHost, shapes As List(Of Shape)) As Shape
        Dim l, b, r, t As Double
        Shape.BoxOf(shapes, l, b, r, t)
        Dim g As New Shape(host, VisShapeTypes.visTypeGroup)
        g.Cells("Width").ResultIU = r - l : g.Cells("Height").ResultIU = t - b
        g.Cells("PinX").ResultIU = (l + r) / 2 : g.Cells("PinY").ResultIU = (b + t) / 2
        For Each s In shapes.ToList()
            host.Shapes.List.Remove(s)
            s._parent = g
            s.Cells("PinX").ResultIU = s.Cells("PinX").ResultIU - l
            s.Cells("PinY").ResultIU = s.Cells("PinY").ResultIU - b
            g.Shapes.List.Add(s)
        Next
        host.Shapes.List.Add(g)
        Return g
    End Function

    Public Sub Delete()
        For Each s In List
            s.Delete()
        Next
        List.Clear()
    End Sub

    Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
        Return List.ToList().GetEnumerator()
    End Function
End Class
