' A tree node with a caption, a GUID and a physical-object flag, serializable both by
' XmlSerializer and by the data-contract serializer. The interface view and the concrete List(Of
' HierarchyElement) used by the serializers share one backing property. Parent is not serialized
' and AddChild does not set it, so RebuildParentLinks has to run on the root after loading or
' building a tree before ListOfParents gives a full chain. ListOfLeafElements walks downward
' collecting physical objects and drops deeper duplicates by GUID. ListOfParents walks upward and
' returns the chain ordered from the root. DeleteChild swaps in a new children list instead of
' removing in place.
Imports Valvato.Vistable.LayoutLibrary.Model
Imports System.Xml.Serialization
Imports System.Runtime.Serialization


Namespace Model


    ''' <summary>
    ''' Element in hierarchy
    ''' </summary>
    <DataContract(Name:="HierarchyElement")>
    Public Class HierarchyElement
        Implements IHierarchyElement
        ''' <summary>
        ''' XmlSerializer needs this public parameterless constructor; it leaves Children as
        ''' Nothing, which the members below check for before use.
        ''' </summary>
        Sub New()

        End Sub
        <XmlElement("Caption")>
        <DataMember(name:="Caption")> _
        Public Property Caption As String Implements IHierarchyElement.Caption
        ''' <summary>
        ''' Backing store for the interface's Children. XmlIgnore keeps XmlSerializer from emitting
        ''' it next to the public Children, and the data-contract serializer skips it because it has
        ''' no DataMember.
        ''' </summary>
        <XmlIgnore>
        Private Property Childrens As IEnumerable(Of IHierarchyElement) Implements IHierarchyElement.Children
        <XmlElement("Children")>
        <DataMember(name:="Children")> _
        Public Property Children As List(Of HierarchyElement)
            Get
                ' The cast only succeeds while the stored value is a List(Of HierarchyElement), so
                ' any other enumerable assigned through the interface makes this getter throw
                ' InvalidCastException.
                Return CType(Me.Childrens, List(Of HierarchyElement))
            End Get
            Set(value As List(Of HierarchyElement))
                Me.Childrens = value
            End Set
        End Property
        <XmlElement("IsPhysicalObject")>
        <DataMember(name:="IsPhysicalObject")> _
        Public Property IsPhysicalObject As Boolean Implements IHierarchyElement.IsPhysicalObject
        <XmlElement("GUID")>
        <DataMember(name:="GUID")> _
        Public Property GUID As String Implements IHierarchyElement.GUID
        <XmlIgnore>
        Public ReadOnly Property ListOfLeafElements As List(Of IHierarchyElement) Implements IHierarchyElement.ListOfLeafElements
            Get
                ' Direct children are added first if physical. The results of each child's own
                ' recursive call are then merged in, so the list holds every physical descendant
                ' at any depth, including ones that have children. For example, R has children A
                ' (physical, with physical child B) and C (not physical, with physical child D); R
                ' returns [A, B, D].
                Dim lst As New List(Of IHierarchyElement)

                If Me.Children IsNot Nothing Then
                    For Each child As IHierarchyElement In Me.Children
                        If child.IsPhysicalObject Then
                            lst.Add(child)
                        End If
                    Next
                End If

                Dim leavesOfChildren As New List(Of IHierarchyElement)
                If Me.Children IsNot Nothing Then
                    For Each child As IHierarchyElement In Me.Children
                        For Each childOfChild In child.ListOfLeafElements
                            leavesOfChildren.Add(childOfChild)
                        Next
                    Next
                End If

                For Each leafOfChild As IHierarchyElement In leavesOfChildren
                    ' Only descendants from deeper levels are checked against the GUIDs already
                    ' collected, so a node reached twice is kept once.
                    If ListContainsElement(lst, leafOfChild) = False Then
                        lst.Add(leafOfChild)
                    End If
                Next


                Return lst
            End Get
        End Property
        Private Function ListContainsElement(hierarchyElements As List(Of IHierarchyElement), element As IHierarchyElement) As Boolean
            If hierarchyElements Is Nothing Then
                Return False
            End If
            If element Is Nothing Then
                Return False
            End If
            For Each item As IHierarchyElement In hierarchyElements
                ' VB string equality treats two GUIDs that are both Nothing as equal, so elements
                ' without a GUID count as the same element here.
                If item.GUID = element.GUID Then
                    Return True
                End If
            Next
            Return False

        End Function
        <XmlIgnore>
        Public ReadOnly Property ListOfParents As List(Of IHierarchyElement) Implements IHierarchyElement.ListOfParents
            Get
                Dim lst As List(Of IHierarchyElement)
                ' Each level gets a new list from its parent's call and appends its own parent,
                ' giving root-first order. For example, with C under B under A, A yields [], B
                ' yields [A] and C yields [A, B].
                If Me.Parent IsNot Nothing Then
                    lst = Me.Parent.ListOfParents
                    lst.Add(Me.Parent)
                Else
                    lst = New List(Of IHierarchyElement)
                End If

                Return lst
            End Get
        End Property
        <XmlIgnore>
        Public Property Parent As IHierarchyElement Implements IHierarchyElement.Parent

        ''' <summary>
        ''' This constructor links upward only; the new element is not added to the parent's
        ''' Children, so AddChild must also be called on the parent.
        ''' </summary>
        Public Sub New(caption As String, guid As String, isPhysicalObject As Boolean, parent As IHierarchyElement)
            Me.Caption = caption
            Me.GUID = guid
            Me.IsPhysicalObject = isPhysicalObject
            Me.Parent = parent
        End Sub
        ''' <summary>
        ''' With the concrete list typed as HierarchyElement, the value is narrowed on insertion, so
        ''' only HierarchyElement instances can be stored without an InvalidCastException.
        ''' </summary>
        Public Sub AddChild(value As IHierarchyElement) Implements IHierarchyElement.AddChild
            If Me.Children Is Nothing Then
                Me.Children = New List(Of HierarchyElement)
            End If
            Me.Children.Add(value)
        End Sub
        ''' <summary>
        ''' Sets Parent top-down and depth-first so each descendant points at its direct container;
        ''' a node whose Children is Nothing ends the recursion.
        ''' </summary>
        Public Sub RebuildParentLinks() Implements IHierarchyElement.RebuildParentLinks
            If Me.Children IsNot Nothing Then
                For Each item As HierarchyElement In Me.Children
                    item.Parent = Me
                    item.RebuildParentLinks()
                Next
            End If
        End Sub
        Public Sub DeleteChild(value As IHierarchyElement) Implements IHierarchyElement.DeleteChild
            ' A Nothing list is replaced by an empty one, so calling this on a childless node
            ' leaves Children non-Nothing.
            If Me.Children Is Nothing Then
                Me.Children = New List(Of HierarchyElement)
            End If
            Dim itemToDelete As IHierarchyElement = Nothing
            For Each child As HierarchyElement In Me.Children
                ' A child matches by reference, or by equal GUIDs when both are set. Only the
                ' first match is removed.
                If child Is value OrElse (child.GUID IsNot Nothing AndAlso value.GUID IsNot Nothing AndAlso child.GUID = value.GUID) Then
                    itemToDelete = child
                    Exit For
                End If
            Next

            ' When nothing matched, the existing list is kept; otherwise a new list without the
            ' match replaces it, and callers still holding the old list see no change.
            If itemToDelete IsNot Nothing Then
                Dim lst As List(Of HierarchyElement) = New List(Of HierarchyElement)
                For Each child As HierarchyElement In Me.Children
                    If child IsNot itemToDelete Then
                        lst.Add(child)
                    End If
                Next
                Me.Children = lst
            End If
        End Sub
    End Class
End Namespace
