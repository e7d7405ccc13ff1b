' Abstract data-contract base whose reference-preserving serialization keeps shared object
' identity, and whose ExtensionData carries unknown XML members through a round trip.
Imports System.Runtime.Serialization

Namespace Storage
    <DataContract(IsReference:=True)> _
    Public MustInherit Class DataStorageBase
        Implements IExtensibleDataObject

        Protected Sub New()
        End Sub

        Public Property ExtensionData As System.Runtime.Serialization.ExtensionDataObject Implements System.Runtime.Serialization.IExtensibleDataObject.ExtensionData


    End Class
End Namespace
