''' <summary>
''' Serializable message without fields; its type alone carries the meaning.
''' </summary>
<Serializable()>
Public Class VRDTOTrackingShotCancel
End Class
