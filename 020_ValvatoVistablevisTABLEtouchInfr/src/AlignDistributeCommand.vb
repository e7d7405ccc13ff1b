'''<summary>Available commands n the align and distribute module</summary>
Public NotInheritable Class AlignDistributeCommand
    ''' <summary>
    ''' Every field holds a distinct string and the private constructor stops callers from creating
    ''' more, so = on these fields gives the same answer as Is.
    ''' </summary>
    Public Shared ReadOnly Unspecified As New AlignDistributeCommand("")
    Public Shared ReadOnly AlignLeft As New AlignDistributeCommand("ALIGNLEFT")
    Public Shared ReadOnly AlignVertical As New AlignDistributeCommand("ALIGNVERTICAL")
    Public Shared ReadOnly AlignRight As New AlignDistributeCommand("ALIGNRIGHT")
    Public Shared ReadOnly AlignTop As New AlignDistributeCommand("ALIGNTOP")
    Public Shared ReadOnly AlignHorizontal As New AlignDistributeCommand("ALIGNHORIZONTAL")
    Public Shared ReadOnly AlignBottom As New AlignDistributeCommand("ALIGNBOTTOM")
    Public Shared ReadOnly DistributeHorizontal As New AlignDistributeCommand("DISTRIBUTEH")
    Public Shared ReadOnly DistributeVertical As New AlignDistributeCommand("DISTRIBUTEV")
    Public Shared ReadOnly CompactHorizontal As New AlignDistributeCommand("COMPACTHORIZONTAL")
    Public Shared ReadOnly CompactVertical As New AlignDistributeCommand("COMPACTVERTICAL")
    Public Shared ReadOnly RowHorizontal As New AlignDistributeCommand("ROWHORIZONTAL")
    Public Shared ReadOnly RowVertical As New AlignDistributeCommand("ROWVERTICAL")
    
    Private ReadOnly _name As String
    ''' <summary>
    ''' Private on a NotInheritable class, so the shared fields above are the only instances; they
    ''' are created once, when the class is first used.
    ''' </summary>
    Private Sub New(name As String)
        _name = name
    End Sub

    Public Overrides Function ToString() As String
        Return _name
    End Function

    ''' <summary>
    ''' Two instances are equal when their names match by VB string comparison, and Select Case on
    ''' this type goes through this operator. Both operands must be non-Nothing, because ToString is
    ''' called on each, so test for Nothing with Is.
    ''' </summary>
    Public Shared Operator = (im1 As AlignDistributeCommand, im2 As AlignDistributeCommand) As Boolean
        Return im1.ToString() = im2.ToString()
    End Operator

    Public Shared Operator <>(im1 As AlignDistributeCommand, im2 As AlignDistributeCommand) As Boolean
        Return im1.ToString() <> im2.ToString()
    End Operator
End Class
