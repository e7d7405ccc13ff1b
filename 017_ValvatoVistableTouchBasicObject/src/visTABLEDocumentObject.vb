' Wraps a Visio document to expose two things: its HiddenCaption flag, kept in a user cell on the
' document sheet, and its colour table, which Color2Long reads by index.
Imports Microsoft.Office.Interop.Visio
Public Class visTABLEDocumentObject
    Dim _doc As Document
    Public Sub New(ByVal doc As Document)
        _doc = doc
    End Sub
    Public Property HiddenCaption As Boolean
        Get
            ' A missing cell reads as "0", and any nonzero number converts to True.
            Dim num = Convert.ToInt16(Valvato.Vistable.Touch.UserCell.UserCell.LeseNutzerZelle(_doc.DocumentSheet, Valvato.Vistable.TypeLibrary.UserCellNames.UserCellName(Valvato.Vistable.TypeLibrary.UserCellNames.UserCells.vu_doc_HiddenCaption), False, "0", False))
            Return Convert.ToBoolean(num)
        End Get
        Set(value As Boolean)
            ' CInt(True) is -1 in VB, so Math.Abs writes 1 for True and 0 for False.
            Valvato.Vistable.Touch.UserCell.UserCell.SchreibeNutzerZelle(_doc.DocumentSheet, Valvato.Vistable.TypeLibrary.UserCellNames.UserCellName(Valvato.Vistable.TypeLibrary.UserCellNames.UserCells.vu_doc_HiddenCaption), False, CStr(Math.Abs(CInt(value))), False, False)
        End Set
    End Property
    Public ReadOnly Property DocColors As Colors
        Get
            Return _doc.Colors
        End Get
    End Property
End Class
