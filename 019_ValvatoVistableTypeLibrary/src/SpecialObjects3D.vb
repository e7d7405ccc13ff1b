''' <summary>
''' Reports whether an external id maps to a non-empty special master GUID that appears among all
''' symbol GUIDs.
''' </summary>
Public NotInheritable Class SpecialObjects3D

    Public Shared ReadOnly Property IsAxisSwitched(ByVal id As Integer) As Boolean
        Get
            Dim g = SpecialMasterGuids.GuidFromExternalId(id)
            Return g <> Guid.Empty AndAlso SpecialMasterGuids.AllSymbolGuids.Contains(g)
        End Get
    End Property

End Class
