Imports Microsoft.Win32.SafeHandles


Namespace DataStorage
  Public Interface IStorageService
    Inherits IDisposable
    ''' <summary>
    ''' The Real File name where a service will be serialized to (see PathToTemporaryFiles property) or deserialized from
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    ReadOnly Property FileForSerialization As String


    ''' <summary>
    ''' Success comes back as a Boolean. Details of a failure are exposed through LastException,
    ''' which is set by SetLastException.
    ''' </summary>
    Function Serialize() As Boolean

    Function Deserialize() As Boolean
    Property SerializationDisabled As Boolean
    Property PathToTemporaryFiles As String
    ReadOnly Property FileName As String

    ReadOnly Property LastException As Exception
    Sub SetLastException(value As Exception, errorMessage As String)

    ''' <summary>
    ''' The hooks bracket each pass: Before runs first, and After receives whether that pass failed.
    ''' </summary>
    Sub BeforeSerialize()
    Sub AfterSerialize(errorOnSerialize As Boolean)
    Sub BeforeDeserialize()
    Sub AfterDeserialize(errorOnDeserialize As Boolean)
    Sub Init()

    ''' <summary>
    ''' Drops the kept data; the service stays usable.
    ''' </summary>
    Sub Clear()
  End Interface

  Public Interface IStorageService(Of T)
    Inherits IStorageService


    ''' <summary>
    ''' These Overloads add typed forms beside the untyped Serialize and Deserialize. Deserialize
    ''' hands the object back through ByRef.
    ''' </summary>
    Overloads Function Serialize(value As T) As Boolean
    Overloads Function Deserialize(ByRef returnValue As T) As Boolean

    ''' <summary>
    ''' The kept object that the untyped Serialize writes and Deserialize fills.
    ''' </summary>
    Property Data As T
  End Interface
End Namespace
