' Contract for loading a hierarchy tree, returned as its root element, from the VTL file at the
' given path.
Imports Valvato.Vistable.LayoutLibrary.Model

Namespace DataProvider
    Friend Interface IHierarchyDataProviderReader

        Function ReadFromVTL(file As String) As IHierarchyElement
    End Interface
End Namespace
