' Stand-in for Microsoft.Office.Interop.Visio: the collections (Shapes, Layers, Pages, Masters, Documents,
' Colors) and the layer, kept in memory; indexes are 1-based, names are matched ignoring case.
Imports System.Runtime.InteropServices

''' <summary>What holds top-level shapes and layers: a page or a master.</summary>
Friend Interface IShapeHost
    ReadOnly Property Shapes As Shapes
    ReadOnly Property Layers As Layers
    ReadOnly Property Document As Document
    Function NextShapeId() As Integer
End Interface

''' <summary>
''' Base of the collections: a list read by 1-based index or by name (each collection says how a name matches);
''' a missing item throws as Visio does.
''' </summary>
Public MustInherit Class VisioCollection(Of T As Class)
    Implements IEnumerable
    Friend ReadOnly List As New List(Of T)

    Public ReadOnly Property Count As Short
        Get
            Return CShort(List.Count)
        End Get
    End Property

    Protected Function ItemBy(nameOrIndex As Object, byName As Func(Of String, T)) As T
        Dim item As T = Nothing
        If TypeOf nameOrIndex Is String Then
            item = byName(CStr(nameOrIndex))
        ElseIf CInt(nameOrIndex) >= 1 AndAlso CInt(nameOrIndex) <= List.Count Then
            item = List(CInt(nameOrIndex) - 1)
        End If
        If item Is Nothing Then Throw New COMException("Object name not found.", &H86DB03F0)
        Return item
    End Function

    Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
        Return List.ToList().GetEnumerator()
    End Function
End Class

Public Class Shapes
    Inherits VisioCollection(Of Shape)
    Friend Sub New()
    End Sub

    ''' <summary>By 1-based index, by unique ID "{GUID}" ("*{GUID}" also searches inside groups) or by name.</summary>
    Default Public ReadOnly Property Item(nameOrIndex As Object) As Shape
        Get
            Return ItemBy(nameOrIndex, Function(key)
                                           Dim deep = key.StartsWith("*")
                                           If deep Then key = key.Substring(1)
                                           Dim candidates = If(deep, All(List), List)
                                           Return If(candidates.FirstOrDefault(Function(x) x.StoredGuid.Length > 0 AndAlso String.Equals(x.StoredGuid, key, StringComparison.OrdinalIgnoreCase)),
                                                     candidates.FirstOrDefault(Function(x) String.Equals(x.Name, key, StringComparison.OrdinalIgnoreCase)))
                                       End Function)
        End Get
    End Property

    ''' <summary>The shapes and all their sub-shapes.</summary>
    Friend Shared Function All(shapes As IEnumerable(Of Shape)) As IEnumerable(Of Shape)
        Return shapes.SelectMany(Function(s) {s}.Concat(All(s.Shapes.List)))
    End Function

    ''' <summary>A host's next shape ID: one above both the last one given (lastId, which it updates) and every ID in its shapes.</summary>
    Friend Shared Function NextId(owner As Shapes, ByRef lastId As Integer) As Integer
        lastId = Math.Max(lastId, All(owner.List).Select(Function(s) s.ID).DefaultIfEmpty(0).Max()) + 1
        Return lastId
    End Function
End Class

Public Class Layer
    Private ReadOnly _cells As New Dictionary(Of Short, Cell)
    Friend ReadOnly Owner As Layers

    Friend Sub New(owner As Layers, name As String)
        Me.Owner = owner
        Me.Name = name
        CellsC(VisCellIndices.visLayerVisible).ResultIU = 1
    End Sub

    Public Property Name As String
    Public Property NameU As String
        Get
            Return Name
        End Get
        Set(value As String)
            Name = value
        End Set
    End Property

    Public ReadOnly Property Index As Short
        Get
            Return CShort(Owner.List.IndexOf(Me) + 1)
        End Get
    End Property

    Public ReadOnly Property CellsC(index As Short) As Cell
        Get
            If Not _cells.ContainsKey(index) Then _cells(index) = New Cell(Nothing, "Layers.Row_" & index)
            Return _cells(index)
        End Get
    End Property

    ''' <summary>Puts a shape on the layer; a group's sub-shapes go too, keeping their other layers only when fPresMems is not 0.</summary>
    Public Sub Add(sheetObject As Shape, fPresMems As Short)
        If Not sheetObject.MemberOf.Contains(Me) Then sheetObject.MemberOf.Add(Me)
        For Each s In Shapes.All(sheetObject.Shapes.List)
            If fPresMems = 0 Then s.MemberOf.Clear()
            If Not s.MemberOf.Contains(Me) Then s.MemberOf.Add(Me)
        Next
    End Sub

    ''' <summary>Takes a shape off the layer; a group's sub-shapes too when fPresMems is 0.</summary>
    Public Sub Remove(sheetObject As Shape, fPresMems As Short)
        sheetObject.MemberOf.Remove(Me)
        If fPresMems = 0 Then
            For Each s In Shapes.All(sheetObject.Shapes.List)
                s.MemberOf.Remove(Me)
            Next
        End If
    End Sub

    ''' <summary>Deletes the layer, and the shapes on it when fDeleteShapes is not 0.</summary>
    Public Sub Delete(fDeleteShapes As Short)
        For Each s In Shapes.All(Owner.Host.Shapes.List).Where(Function(x) x.MemberOf.Contains(Me)).ToList()
            s.MemberOf.Remove(Me)
            If fDeleteShapes <> 0 Then s.Delete()
        Next
        Owner.List.Remove(Me)
    End Sub
End Class

Public Class Layers
    Inherits VisioCollection(Of Layer)
    Friend ReadOnly Host As IShapeHost

    Friend Sub New(host As IShapeHost)
        Me.Host = host
    End Sub

    Default Public ReadOnly Property Item(nameOrIndex As Object) As Layer
        Get
            Return ItemBy(nameOrIndex, AddressOf Find)
        End Get
    End Property

    Public Function Add(layerName As String) As Layer
        Dim l = Find(layerName)
        If l Is Nothing Then
            l = New Layer(Me, layerName)
            List.Add(l)
        End If
        Return l
    End Function

    Friend Function Find(name As String) As Layer
        Return List.FirstOrDefault(Function(x) String.Equals(x.Name, name, StringComparison.OrdinalIgnoreCase))
    End Function

    ''' <summary>Puts copied shapes on this host's layers of the names they had.</summary>
    Friend Sub Attach(layerNames As Dictionary(Of Shape, List(Of String)))
        For Each kv In layerNames
            For Each n In kv.Value
                Dim l = Add(n)
                If Not kv.Key.MemberOf.Contains(l) Then kv.Key.MemberOf.Add(l)
            Next
        Next
    End Sub
End Class

Public Class Pages
    Inherits VisioCollection(Of Page)
    Private ReadOnly _doc As Document

    Friend Sub New(doc As Document)
        _doc = doc
    End Sub

    Default Public ReadOnly Property Item(nameOrIndex As Object) As Page
        Get
            Return ItemBy(nameOrIndex, Function(n) List.FirstOrDefault(Function(x) String.Equals(x.Name, n, StringComparison.OrdinalIgnoreCase)))
        End Get
    End Property

    Public Function Add() As Page
        Dim p As New Page(_doc) With {.Name = "Page-" & (List.Count + 1)}
        List.Add(p)
        Return p
    End Function
End Class

Public Class Masters
    Inherits VisioCollection(Of Master)
    Private ReadOnly _doc As Document

    Friend Sub New(doc As Document)
        _doc = doc
    End Sub

    Default Public ReadOnly Property Item(nameOrIndex As Object) As Master
        Get
            Return ItemBy(nameOrIndex, Function(n) List.FirstOrDefault(Function(x) String.Equals(x.Name, n, StringComparison.OrdinalIgnoreCase) OrElse x.UniqueID = n))
        End Get
    End Property

    ''' <summary>Makes a new master of a copy of a shape (or of a master's shapes).</summary>
    Public Function Drop(objectToDrop As Object, xPos As Double, yPos As Double) As Master
        Dim m As New Master(_doc) With {.Name = "Master." & (List.Count + 1)}
        List.Add(m)
        Master.PlaceCopy(m, objectToDrop, xPos, yPos)
        Return m
    End Function

    ''' <summary>This document's copy of a master, made on its first drop here.</summary>
    Friend Function Local(m As Master) As Master
        If m.Document Is _doc Then Return m
        Dim l = List.FirstOrDefault(Function(x) x.BaseID = m.BaseID)
        If l Is Nothing Then
            l = New Master(_doc) With {.Name = m.Name, .BaseID = m.BaseID}
            List.Add(l)
            Dim names As New Dictionary(Of Shape, List(Of String))
            For Each s In m.Shapes.List
                l.Shapes.List.Add(s.Copy(l, names))
            Next
            l.Layers.Attach(names)
        End If
        Return l
    End Function
End Class

Public Class Color
    Public Property Red As Short
    Public Property Green As Short
    Public Property Blue As Short
End Class

''' <summary>A document's colour table (the eight basic colours, 0-based as in Visio).</summary>
Public Class Colors
    Private ReadOnly _list As New List(Of Color)
    Friend Sub New()
        For Each c In {0, &HFFFFFF, &HFF, &HFF00, &HFF0000, &HFFFF, &HFF00FF, &HFFFF00}
            _list.Add(New Color With {.Red = CShort(c And 255), .Green = CShort((c >> 8) And 255), .Blue = CShort((c >> 16) And 255)})
        Next
    End Sub
    Public ReadOnly Property Count As Short
        Get
            Return CShort(_list.Count)
        End Get
    End Property
    Default Public ReadOnly Property Item(index As Short) As Color
        Get
            Return _list(index)
        End Get
    End Property
End Class
