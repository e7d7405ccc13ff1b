''' <summary>
''' Repairs applied to a document after it has been opened.
''' </summary>
Public NotInheritable Class DocumentMaintenance

    Private Sub New()
    End Sub

    ''' <summary>
    ''' Gives each resource of the document's operations that has lost its name the name of the
    ''' host's resource with the same GUID.
    ''' </summary>
    ''' <param name="document">The opened document.</param>
    ''' <param name="resources">The host's resources.</param>
    Public Shared Sub RecoverLostResourceNames(document As Document, resources As List(Of Resource))
        For Each pl As ProductLine In document.ProductionProgram.ProductLines
            For Each op As Operation In pl.Operations
                If op.Resource IsNot Nothing AndAlso String.IsNullOrEmpty(op.Resource.Name) Then
                    Dim known = resources.FirstOrDefault(Function(r) r IsNot Nothing AndAlso r.GUID = op.Resource.GUID)
                    If known IsNot Nothing Then op.Resource.Name = known.Name
                End If
            Next
        Next
    End Sub

End Class
