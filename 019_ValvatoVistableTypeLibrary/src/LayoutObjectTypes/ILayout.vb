' Contract for a layout: its name and file name, collections of area type names and layers, the
' objects it holds with their overall count, and the current selection, plus members to add area
' types or layers and to load and save it.
Imports System.Collections.ObjectModel
Imports Valvato.Vistable.TypeLibrary.LayoutObjectTypes

Namespace LayoutObjectTypes
    Public Interface ILayout

#Region "Properties"

        ReadOnly Property AreaTypes As ObservableCollection(Of String)

        ReadOnly Property Layers As ObservableCollection(Of ILayer)

        ReadOnly Property Name() As String

        ReadOnly Property FileName() As String

        ReadOnly Property OverallObjectCount() As Integer

        ReadOnly Property Objects() As ILayoutObjectCollection

        ReadOnly Property Selection() As ISelection

#End Region

#Region "Methods"

        Sub AddAreaType(ByVal name As String)

        Function AddLayer(name As String) As ILayer

        Sub Load()

        Sub Save()

#End Region

    End Interface
End Namespace
