Option Strict On
Option Explicit On

Imports System.Collections.Generic

'''<summary>
'''Setzt die Eigenschaften des Layoutobjekts auf Valeus fest, die der Datenprovider zurück gibt.
'''Die Aufzählung der Defaultwerte ist auch die Selection List/Combo Options für die Eigenschaft in der Eigenschaftenliste des Layoutobjekts
'''</summary>
Public Interface IModulePropertySet
    ''' <summary>
    ''' A list of options, while CurrentStencil is one string. Nothing in this interface checks it
    ''' against the list.
    ''' </summary>
    Property AvailableStencils() As List(Of String)
    Property ModuleLabel() As String
    Property ModuleDescription() As String
    Property CurrentStencil() As String

End Interface


'''<summary>
'''Bereitstellung der InputListen für Layoutobjekt-Eigenschaften
'''</summary>

Public Interface IModulePropertyDataService
    '''<summary>
    ''' schreibt die Werte ins Modell
    ''' </summary>
    Sub ApplyProperties(value As IModulePropertySet)

End Interface
