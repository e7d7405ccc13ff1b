' Declares a sealed, empty class in the Gui namespace; it has no members.
Namespace Gui
    Public NotInheritable Class ShowStructuringGUI

    End Class
End Namespace
