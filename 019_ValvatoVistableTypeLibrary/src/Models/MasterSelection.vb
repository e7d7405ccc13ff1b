' Selection of masters whose merged property bag is built over the selection itself.
Imports Valvato.Vistable.TypeLibrary.LayoutObjectTypes

Namespace Models
    Public Class MasterSelection
        Inherits SelectionBase

        Public Overrides ReadOnly Property MergedPropertyBag() As IMergedPropertyBag

            Get
                ' A new bag is built on every read, so two reads give distinct instances.
                Return New MastersMergedProperyBag(Me)
            End Get
        End Property

    End Class
End Namespace
