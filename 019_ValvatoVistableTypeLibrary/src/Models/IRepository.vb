' Repository node in the hierarchy: a base path, its libraries, and flags for network location and
' availability.
Imports System.Collections.ObjectModel
Imports System.ComponentModel

Namespace Models
    Public Interface IRepository
        Inherits IHierarchyElement
        ReadOnly Property BasePath() As String
        Property Libraries() As ObservableCollection(Of ILibrary)
        ReadOnly Property IsNetwork() As Boolean
        ReadOnly Property Available() As Boolean
    End Interface
End Namespace
