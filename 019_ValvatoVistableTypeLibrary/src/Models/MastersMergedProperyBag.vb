Imports Valvato.Vistable.TypeLibrary.LayoutObjectTypes

Namespace Models
    ''' <summary>
    ''' Merged properties of the masters in a MasterSelection.
    ''' </summary>
    Public Class MastersMergedProperyBag
        Inherits MergedPropertyBagBase

        Public Sub New(selection As ISelection)
            MyBase.New(selection)
        End Sub

    End Class
End Namespace
