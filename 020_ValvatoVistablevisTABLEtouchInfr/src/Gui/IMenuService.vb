' Declares the menu service contract. Items are registered against a MenuTypes value. Navigation,
' going back and clearing the journal are then requested per menu type, with an optional callback
' that receives Prism's NavigationResult.
Imports System.Collections.ObjectModel
Imports Prism.Regions

Namespace Gui
    Public Interface IMenuService

        Property ActiveTaskMenuItem As IMenuItem
        Property TaskMenuItems As ObservableCollection(Of IMenuItem)
        Property PropertyMode As Boolean
        Sub RegisterMenuItem(item As IMenuItem, menuType As MenuTypes)
        Sub RequestNavigate(menuType As MenuTypes, source As String, Optional payload As Object = Nothing)
        Sub RequestNavigate(menutype As MenuTypes, source As String, navigationCallback As Action(Of NavigationResult), Optional payload As Object = Nothing)

        ReadOnly Property CanGoBack(menutype As MenuTypes) As Boolean
        Sub GoBack(menutype As MenuTypes)
        Sub UpdateVisibilities()

        Sub ClearJournal(menuType As MenuTypes)
    End Interface

    ''' <summary>
    ''' Values are powers of two so menus can be combined bitwise; for example, TaskMenu Or StatMenu
    ''' gives 5, and each single bit can still be tested on its own.
    ''' </summary>
    <Flags>
    Public Enum MenuTypes
        TaskMenu = 1
        DynMenu = 2
        StatMenu = 4
    End Enum

End Namespace
