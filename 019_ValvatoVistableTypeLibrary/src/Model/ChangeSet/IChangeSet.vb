' Change set of renamed, replaced and deleted resources, each identified by a string guid, with
' methods to record such changes and to reset them.
Imports System.Collections.Generic

Namespace Model.ChangeSet
    ''' <summary>
    ''' With True as its second argument, Obsolete makes any use of IChangeSet a compile error
    ''' rather than a warning, and each member below is marked the same way.
    ''' </summary>
    <Obsolete("2018-04-04: jdoe: Änderungen werden direkt von vtt an logix übermittelt. Das IChangeSet wird nicht mehr verwendet, die Daten auch nicht mehr serialisiert und im Layout mitgeführt.", True)>
    Public Interface IChangeSet
        <Obsolete("2018-04-04", True)>
        Property RenamedRessources() As IEnumerable(Of IRessourceRenamed)
        <Obsolete("2018-04-04", True)>
        Property ReplacedRessources() As IEnumerable(Of IRessourceReplaced)
        <Obsolete("2018-04-04", True)>
        Property DeletedRessources() As IEnumerable(Of IRessourceDeleted)
        <Obsolete("2018-04-04", True)>
        Sub ReplaceRessource(ByVal OldGuid As String, ByVal NewGuid As String, ByVal NewName As String)
        <Obsolete("2018-04-04", True)>
        Sub RenameRessource(ByVal Guid As String, ByVal NewName As String)
        <Obsolete("2018-04-04", True)>
        Sub DeleteRessouce(ByVal guid As String)
        <Obsolete("2018-04-04", True)>
        Sub DeleteRessourceUndo(ByVal guid As String)
        <Obsolete("2018-04-04", True)>
        Sub Reset()
    End Interface

    ''' <summary>
    ''' These record interfaces carry no Obsolete attribute, so they stay usable; their ids are
    ''' plain strings, not System.Guid.
    ''' </summary>
    Public Interface IRessourceRenamed
        Property NewName() As String
        Property Guid() As String
    End Interface

    Public Interface IRessourceReplaced
        Property OldGuid() As String
        Property NewGuid() As String
        Property NewName() As String
    End Interface

    Public Interface IRessourceDeleted
        Property Guid() As String
    End Interface
End Namespace
