Imports Valvato.Vistable.TypeLibrary

Public Interface ILayoutObjectProviderService
    ''' <summary>
    ''' Returns the objects as IPhysicalLayoutObject. A lookup by name goes through
    ''' IPhysicalObjectLocatorService.
    ''' </summary>
    Function ListOfObjects() As List(Of LayoutObjectTypes.IPhysicalLayoutObject)
End Interface

Public Interface IPhysicalObjectLocatorService
    ''' <summary>
    ''' Methode zum Zugriff auf PhysicalObjects auf Anwendungsebene (nicht eingebettet in Visio)
    ''' </summary>
    ''' <param name="name">Name des Objektes (Obacht: Name muss für alle angezeigten Objekte eindeutig sein!</param>
    ''' <returns>Referenz auf das angeforderte Objekt oder nothing</returns>
    ''' <remarks></remarks>
    Function ReturnByName(name As String) As LayoutObjectTypes.IPhysicalLayoutObject
End Interface

Public Interface IBlockLayoutDataService
    ''' <summary>
    ''' Each call takes one action and one compass reference.
    ''' </summary>
    Sub Apply(action As BlockLayoutActionEnum.BlockLayoutAction, reference As ReferencePoint.Compass)
End Interface
