Imports System.Collections.ObjectModel

Namespace Models
    ''' <summary>
    ''' Child catalogs are held in Catalogs. Masters holds only GUIDs, so a master can be listed in
    ''' several catalogs.
    ''' </summary>
    Public Interface ICatalog
        Inherits IHierarchyElement
        ''' <summary>
        ''' Read-only here. OverrideId is the only member of this interface that changes it.
        ''' </summary>
        ReadOnly Property Id As Guid
        Property Author As String
        ''' <summary>
        ''' Eindeutiger Name bezieht sich nur auf die Berechnung des eindeutigen Dateinamens des Katalogs (Dateipfad + Dateiname)
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Property Name As String

        Property Library As ILibrary
        Property Masters As List(Of System.Guid)
        Property Catalogs As ObservableCollection(Of ICatalog)

        Function GetAllSubCatalogs() As List(Of ICatalog)
        Function GetAllMasterGuids() As List(Of System.Guid)

        ''' <summary>
        ''' Ändert die GUID eines geladenen Kataloges. Nutzung nur im Ausnahmefall!
        ''' </summary>
        ''' <remarks></remarks>
        Sub OverrideId()
    End Interface
End Namespace
