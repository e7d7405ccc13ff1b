''' <summary>
''' Wraps the BlockLayoutAction enum: Import is 0 and Export is 1, by declaration order.
''' </summary>
Public Class BlockLayoutActionEnum

    Public Enum BlockLayoutAction
        Import
        Export
    End Enum

End Class
