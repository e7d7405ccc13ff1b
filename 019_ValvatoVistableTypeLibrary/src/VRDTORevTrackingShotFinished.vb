''' <summary>
''' Serializable message with no data; receiving this type is the whole content.
''' </summary>
<Serializable()>
Public Class VRDTORevTrackingShotFinished

End Class
