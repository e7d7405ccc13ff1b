' Wraps a Visio shape as a flow arrow and exposes its flow id. The id is stored in a shape user
' cell named through UserCellNames and is read and written through the UserCell helpers.
Imports Valvato.Vistable.BasicObjectProperties
Imports Valvato.Vistable.Model
Imports Microsoft.Office.Interop.Visio

Public Class visTABLEBasicObjectFlowArrow
    Inherits visTABLEBasicObject
    Public Sub New(ByVal value As Microsoft.Office.Interop.Visio.Shape)
        MyBase.New(value)

    End Sub

    Public Property FlowId As String
        Get

            Try
                ' Double quotes are stripped from the cell text, and any exception while reading
                ' falls through to the empty string.
                Return Valvato.Vistable.Touch.UserCell.UserCell.LeseNutzerZelle(VisioShape, Valvato.Vistable.TypeLibrary.UserCellNames.UserCellName(Valvato.Vistable.TypeLibrary.UserCellNames.UserCells.vu_CONECTIONOBJECT_FLOW_ID), True, "", False).Replace("""", "")
            Catch ex As Exception
            End Try
            Return ""
        End Get
        Set(value As String)
            Try
                ' Quotes are removed before writing, and exceptions, including one from a Nothing
                ' value, are swallowed.
                Valvato.Vistable.Touch.UserCell.UserCell.SchreibeNutzerZelle(VisioShape, Valvato.Vistable.TypeLibrary.UserCellNames.UserCellName(Valvato.Vistable.TypeLibrary.UserCellNames.UserCells.vu_CONECTIONOBJECT_FLOW_ID), True, value.Replace("""", ""), False, False)
            Catch ex As Exception
            End Try
        End Set
    End Property
End Class
