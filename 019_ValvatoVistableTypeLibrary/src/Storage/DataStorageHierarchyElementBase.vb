' Gives hierarchy elements the same reference-preserving data contract, so stored tree nodes keep
' shared references and round-trip unknown XML members through ExtensionData.
Imports System.Runtime.Serialization
Imports Valvato.Vistable.TypeLibrary.Models

Namespace Storage
    <DataContract(IsReference:=True)> _
    Public MustInherit Class DataStorageHierarchyElementBase
        Inherits HierarchyElementBase
        Implements IExtensibleDataObject


        Public Property ExtensionData As System.Runtime.Serialization.ExtensionDataObject Implements System.Runtime.Serialization.IExtensibleDataObject.ExtensionData

    End Class
End Namespace
