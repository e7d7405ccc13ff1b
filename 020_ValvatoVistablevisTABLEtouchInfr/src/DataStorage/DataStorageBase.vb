Imports System.Runtime.Serialization

Namespace DataStorage

    ''' <summary>
    ''' Base class for Types for DataStorage implementations.
    ''' </summary>
    ''' <remarks></remarks>
    <DataContract(IsReference:=True)>
    Public MustInherit Class DataStorageBase
        Implements IExtensibleDataObject

#Region "Properties"

        ''' <summary>
        ''' IsReference on the class keeps shared and cyclic references as one object. This property
        ''' holds unknown elements so they survive a load and save.
        ''' </summary>
        Public Property ExtensionData As ExtensionDataObject Implements IExtensibleDataObject.ExtensionData

#End Region

    End Class

End Namespace
