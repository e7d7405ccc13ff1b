' Plain data record of a replaced resource, published through the TypeLibrary change-set
' interface. It holds the old GUID together with the GUID and name of the resource that replaces
' it.
Namespace Model.ChangeSet
    Public Class RessourceReplaced
        Implements TypeLibrary.Model.ChangeSet.IRessourceReplaced

        Public Property NewGuid As String Implements TypeLibrary.Model.ChangeSet.IRessourceReplaced.NewGuid
        Public Property NewName As String Implements TypeLibrary.Model.ChangeSet.IRessourceReplaced.NewName
        Public Property OldGuid As String Implements TypeLibrary.Model.ChangeSet.IRessourceReplaced.OldGuid
    End Class

End Namespace
