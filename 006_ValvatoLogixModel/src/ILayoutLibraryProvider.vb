Imports System
Imports System.Collections.Generic
Imports Valvato.Vistable.LayoutLibrary.Model

''' <summary>
''' The default property is indexed by a caller string, so provider(caller) returns a layout
''' element.
''' </summary>
Public Interface ILayoutLibraryProvider


	''' <summary>
	''' The Layouts from The LayoutLibrary.
	''' </summary>
	Default Property Layout(caller As String) As IHierarchyElement


	''' <summary>
	''' Loads Resources
	''' </summary>
	Sub Load(FullFilePath As String)


	''' <summary>
	''' Resources(File)
	''' </summary>
	ReadOnly Property Resources As List(Of Resource)


End Interface
