Imports System.Runtime.Serialization

<DataContract(IsReference:=True, [Namespace]:="Valvato.Vistable.TypeLibrary")>
Public MustInherit Class HierarchyElementBase
    Implements IHierarchyElement
    'used for serialization 'DataContracts', references must be tracked 
    'in case child nodes refer to a parent...


    'needs to be overridden in derived classes to be set correctly
    Public MustOverride ReadOnly Property Caption As String Implements IHierarchyElement.Caption

    Public Overridable Property Parent As IHierarchyElement Implements IHierarchyElement.Parent

    Public Overridable Property Children As List(Of IHierarchyElement) Implements IHierarchyElement.Children

    ''' <summary>
    ''' Elements without an identity of their own give Guid.Empty.
    ''' </summary>
    Public Overridable ReadOnly Property Guid As System.Guid Implements IHierarchyElement.Guid
        Get
            Return System.Guid.Empty
        End Get
    End Property

    ''' <summary>
    ''' Returns a new list ordered from the root down to this element, which comes last. For
    ''' root R &gt; A &gt; this, the result is [R, A, this]. A cycle in Parent never ends.
    ''' </summary>
    Public Overridable ReadOnly Property ListOfParents As List(Of IHierarchyElement) Implements IHierarchyElement.ListOfParents
        Get
            Dim list As New List(Of IHierarchyElement)()
            Dim current As IHierarchyElement = Me
            list.Add(current)

            While current.Parent IsNot Nothing
                list.Add(current.Parent)
                current = current.Parent
            End While
            list.Reverse()
            Return list
        End Get
    End Property
End Class
