' Contract for a caption text field that is created from a Visio shape and has a settable font
' size and caption.
Imports Valvato.Vistable.TypeLibrary

Public Interface ITextfield

#Region "Public Methods"

    Sub Create(shp As Microsoft.Office.Interop.Visio.Shape)
#End Region

#Region "Public Interfaces"

    Property FontSize() As Double

    Property Caption() As String



#End Region


End Interface
