' Declares the contract for an object that manages a set of IStorageService instances, chosen by a
' type argument, and serializes or deserializes them together; a SerializeCollectionException is
' exposed through CatchedExceptions.
Namespace DataStorage
Public Interface IStorageManager
    Property PathToTemporaryFiles As String
    Sub Reset()
    Sub InitServices()

    Sub ClearAndRemoveAllServices()

    Sub ReplaceStorageService(Of T)(value As IStorageService, usePathOfManager As Boolean)

    Sub RegisterServiceForDeserialziation(Of T)(value As IStorageService)

    Sub RemoveRegisteredServiceForDeserialization(Of T)()

    Function Deserialize() As Boolean

    Function Serialize() As Boolean

    Function ResolveAndRegisterStorageService(Of T)() As IStorageService


    ReadOnly Property CatchedExceptions As SerializeCollectionException

End Interface

End Namespace
