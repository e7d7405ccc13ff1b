Imports System.Runtime.Serialization

<DataContract(IsReference:=True, Namespace:="Valvato.Vistable.TypeLibrary")>
Public MustInherit Class HierarchyElementBase
    Implements IHierarchyElement

    Public MustOverride ReadOnly Property Caption As String Implements IHierarchyElement.Caption

    Public Overridable Property Children As List(Of IHierarchyElement) Implements IHierarchyElement.Children

    ''' <summary>
    ''' Parent has no DataMember, so it is Nothing after loading until the tree sets it again.
    ''' </summary>
    Public Overridable Property Parent As IHierarchyElement Implements IHierarchyElement.Parent

    ''' <summary>
    ''' Root comes first and the direct parent last, with this element left out. A root gets an
    ''' empty list. For C under B under A the result is [A, B]. A cycle of Parent links never
    ''' ends the loop.
    ''' </summary>
    Public Overridable ReadOnly Property ListOfParents As List(Of IHierarchyElement) Implements IHierarchyElement.ListOfParents
        Get
            Dim parents As List(Of IHierarchyElement) = New List(Of IHierarchyElement)
            ' This loop will work up the hierarchy until it gets to the highest parent
            Dim lastParent As IHierarchyElement = Me
            ' Loop for running up through the objects
            While Not (lastParent.Parent Is Nothing)
                parents.Add(lastParent.Parent)
                lastParent = lastParent.Parent
            End While
            ' Reversing the list elements will result in the root parent and down for descending
            parents.Reverse()
            Return parents
        End Get
    End Property

    Public MustOverride ReadOnly Property Guid As Guid Implements IHierarchyElement.Guid

End Class
