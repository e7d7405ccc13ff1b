' Builds hierarchy nodes that keep their caption, child list and identifier in private fields
' marked for data-contract serialization. Parent and ListOfParents come from the base class, where
' Parent carries no data member, so it is not restored on deserialization.
Imports System.Runtime.Serialization

''' <summary>
''' This class is used to create the hierarchy as the load environment does not dispose with its own model elements.
''' </summary>
''' <remarks></remarks>
<DataContract(IsReference:=True, Name:="LEHierarchyElement", Namespace:="http://schemas.valvato.de/vistable/typeLibrary")>
Public Class LEHierarchyElement
    Inherits HierarchyElementBase

    <DataMember(Name:="Caption")>
    Private _caption As String

    <DataMember(Name:="Children")>
    Private _children As List(Of IHierarchyElement)

    <DataMember(Name:="Guid")>
    Private _guid As Guid


    ''' <summary>
    ''' The children list is stored by reference, so later changes to the caller's list show up
    ''' here. Parent is left unset, so ListOfParents returns an empty list until a caller assigns
    ''' it.
    ''' </summary>
    Public Sub New(ByVal caption As String, ByVal children As List(Of IHierarchyElement), ByVal guid As Guid)
        Me._caption = caption
        Me._children = children
        Me._guid = guid
    End Sub

    Public Overrides ReadOnly Property Caption As String
        Get
            Return Me._caption
        End Get
    End Property

    Public Overrides Property Children As List(Of IHierarchyElement)
        Get
            Return Me._children
        End Get
        Set(value As List(Of IHierarchyElement))
            Me._children = value
        End Set
    End Property

    Public Overrides ReadOnly Property Guid As Guid
        Get
            Return Me._guid
        End Get
    End Property

End Class
