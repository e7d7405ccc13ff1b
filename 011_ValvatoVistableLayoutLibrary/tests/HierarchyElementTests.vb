Imports System.IO
Imports System.Runtime.Serialization
Imports Valvato.Vistable.LayoutLibrary.Model

Public Class HierarchyElementTests

    ''' <summary>
    ''' Builds r (Layout) holding a (Hall), which holds b (Press) and g (Group); only a and b are
    ''' created as physical objects. Each child gets its parent in the constructor and is also added
    ''' with AddChild.
    ''' </summary>
    Private Shared Function Tree(ByRef a As HierarchyElement, ByRef b As HierarchyElement) As HierarchyElement
        Dim root As New HierarchyElement("Layout", "r", False, Nothing)
        a = New HierarchyElement("Hall", "a", True, root)
        b = New HierarchyElement("Press", "b", True, a)
        root.AddChild(a)
        a.AddChild(b)
        a.AddChild(New HierarchyElement("Group", "g", False, a))
        Return root
    End Function

    <Fact>
    Public Sub HierarchyParentsAndLeaves()
        Dim a As HierarchyElement = Nothing, b As HierarchyElement = Nothing
        Dim root = Tree(a, b)
        ' Parents are listed from the root down, and the root itself has none.
        Assert.Equal({"r", "a"}, b.ListOfParents.Select(Function(e) e.GUID))
        Assert.Empty(root.ListOfParents)
        ' Both expected lists hold exactly the physical elements below the start: a counts
        ' although it has children, and g is left out.
        Assert.Equal({"a", "b"}, root.ListOfLeafElements.Select(Function(e) e.GUID))
        Assert.Equal({"b"}, a.ListOfLeafElements.Select(Function(e) e.GUID))
    End Sub

    <Fact>
    Public Sub DeleteChildByGuid()
        Dim a As HierarchyElement = Nothing, b As HierarchyElement = Nothing
        Dim root = Tree(a, b)
        ' Deletion matches by GUID, so a different object carrying "b" removes b, and an unknown
        ' GUID changes nothing.
        a.DeleteChild(New HierarchyElement("other", "b", False, Nothing))
        Assert.Equal({"g"}, a.Children.Select(Function(e) e.GUID))
        a.DeleteChild(New HierarchyElement("x", "unknown", False, Nothing))
        Assert.Single(a.Children)
    End Sub

    <Fact>
    Public Sub SerializeAndReadBack()
        Dim a As HierarchyElement = Nothing, b As HierarchyElement = Nothing
        Dim root = Tree(a, b)
        Dim ser As New DataContractSerializer(GetType(HierarchyElement))
        Dim back As HierarchyElement
        Using ms As New MemoryStream()
            ser.WriteObject(ms, root)
            ms.Position = 0
            back = CType(ser.ReadObject(ms), HierarchyElement)
        End Using
        ' After deserialization, captions and flags survive but the parent links stay empty until
        ' RebuildParentLinks restores them.
        Dim press = back.Children(0).Children(0)
        Assert.Equal("Press", press.Caption)
        Assert.True(press.IsPhysicalObject)
        Assert.Empty(press.ListOfParents)
        back.RebuildParentLinks()
        Assert.Equal({"r", "a"}, press.ListOfParents.Select(Function(e) e.GUID))
    End Sub

End Class
