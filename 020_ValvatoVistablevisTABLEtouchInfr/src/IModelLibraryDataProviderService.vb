''' Fabrikmodul-Aufzählung, die in Nachbildungs-Komponente aktive Elemente drauf rendert
Public Interface IModelLibraryModel
    Function DropToCurrentPage() As TypeLibrary.LayoutObjectTypes.IPhysicalLayoutObject
    ''' <summary>
    ''' The generic overload lets the caller choose the returned type instead of
    ''' IPhysicalLayoutObject.
    ''' </summary>
    Function DropToCurrentPage(Of T)() As T
End Interface


''' <summary>
''' Datenzugriff auf das Maschinensortiment
''' </summary>
Public Interface IModelLibraryDataProviderService
    Function GetModelByName(name As String) As IModelLibraryModel
End Interface
