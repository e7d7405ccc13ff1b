Imports System.Collections.ObjectModel
Imports System.Runtime.Serialization

Namespace Models
    ''' <summary>
    ''' A catalog of a library: a named list of master Guids and sub-catalogs. It is stored inside
    ''' its library's file.
    ''' </summary>
    <DataContract(IsReference:=True), KnownType(GetType(Catalog))>
    Public Class Catalog
        Inherits HierarchyElementBase
        Implements ICatalog

        Public Sub New([library] As ILibrary, name As String)
            Me.New([library], name, "")
        End Sub

        Public Sub New([library] As ILibrary, name As String, author As String)
            _id = System.Guid.NewGuid()
            Me.Library = [library]
            Me.Parent = [library]
            Me.Name = name
            Me.Author = author
        End Sub

        <DataMember(Name:="Id")> Private _id As Guid
        Public ReadOnly Property Id As Guid Implements ICatalog.Id
            Get
                Return _id
            End Get
        End Property

        Public Overrides ReadOnly Property Guid As Guid
            Get
                Return _id
            End Get
        End Property

        <DataMember()> Public Property Author As String Implements ICatalog.Author
        <DataMember()> Public Property Name As String Implements ICatalog.Name

        ''' <summary>
        ''' Not stored; set when the library is read.
        ''' </summary>
        Public Property Library As ILibrary Implements ICatalog.Library

        <DataMember()> Public Property Masters As New List(Of Guid) Implements ICatalog.Masters
        <DataMember()> Public Property Catalogs As New ObservableCollection(Of ICatalog) Implements ICatalog.Catalogs

        Public Overrides ReadOnly Property Caption As String
            Get
                Return Name
            End Get
        End Property

        ''' <summary>
        ''' All catalogs below this one, at any depth.
        ''' </summary>
        Public Function GetAllSubCatalogs() As List(Of ICatalog) Implements ICatalog.GetAllSubCatalogs
            Dim result As New List(Of ICatalog)
            For Each c In Catalogs
                result.Add(c)
                result.AddRange(c.GetAllSubCatalogs())
            Next
            Return result
        End Function

        ''' <summary>
        ''' The masters of this catalog and of all catalogs below it.
        ''' </summary>
        Public Function GetAllMasterGuids() As List(Of Guid) Implements ICatalog.GetAllMasterGuids
            Dim result As New List(Of Guid)(Masters)
            For Each c In GetAllSubCatalogs()
                result.AddRange(c.Masters)
            Next
            Return result
        End Function

        Public Sub OverrideId() Implements ICatalog.OverrideId
            _id = System.Guid.NewGuid()
        End Sub

    End Class
End Namespace
