' Persists one value of type T to an XML file and reads it back, on behalf of a storage manager.
' The target file is PathToTemporaryFiles, which falls back to the manager's path, combined with
' the FileName supplied by the subclass. The non-generic Serialize and Deserialize move the
' subclass's Data property through the typed overloads, which catch errors and return False
' instead of throwing. The failure is kept in _lastException and read through LastException. The
' manager drives the flow by calling BeforeX, then X, then AfterX with the error flag; these hooks
' reach protected overridables that do nothing unless a subclass overrides them.
Imports System.IO
Imports System.Runtime.Serialization
Imports Valvato.Logix

Namespace DataStorage

    ''' <summary>
    ''' Base class for all StorageService Implementations.
    ''' 
    ''' Override FileName property.
    ''' Pay close attention to how the kept property’s DataMember-Attribute implemented!
    ''' </summary>
    ''' <typeparam name="T"></typeparam>
    ''' <remarks>Kept Property must be marked with a DataMember (NOT DataMemeberAttribute)-Attribute.
    ''' Subclasses MUST register the kept Tpye for DataContractSerialziation.</remarks>
    <DataContract()>
    Public MustInherit Class AbstractStorageService(Of T)
        Implements IStorageService(Of T)


#Region "Fields"

        ''' <summary>
        ''' Used only as the fallback source of PathToTemporaryFiles when no path of its own has
        ''' been set; it may be Nothing.
        ''' </summary>
        Private _storageManager As IStorageManager

        ''' <summary>
        ''' Pairs the caught exception with a descriptive message; LastException rebuilds an
        ''' Exception from both on each read.
        ''' </summary>
        Private _lastException As Tuple(Of Exception, String)

        ''' <summary>
        ''' An empty value means "use the manager's path"; see the PathToTemporaryFiles getter.
        ''' </summary>
        Private _pathToTemporaryFiles As String = ""

        Private _serializationDisabled As Object = False

#End Region

#Region "Constructors"

        ''' <summary>
        ''' Obsolete with error set to True makes any compiled call to this constructor a compile
        ''' error, so every subclass must pass a manager; the throw only fires if it is reached
        ''' another way.
        ''' </summary>
        <Obsolete("Please use New(storageManager As IStorageManager) to provide an instance of IStorageManager.", True)>
        Public Sub New()
            Throw New NotImplementedException("You'll have to specify an instance of IStorageManager")
        End Sub

        ''' <summary>
        ''' Passing Nothing is accepted; PathToTemporaryFiles then returns "" unless a path is set
        ''' directly.
        ''' </summary>
        Public Sub New(storageManager As IStorageManager)
            Me._storageManager = storageManager
        End Sub

#End Region

#Region "Properties"

        ''' <summary>
        ''' The exception occured within the last attribute invokation.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property LastException As Exception Implements IStorageService(Of T).LastException
            Get
                ' When nothing has been recorded, reading Item2 on Nothing throws, and the catch
                ' turns that into a Nothing result. Each read returns a new Exception whose
                ' message is the stored text and whose inner exception is the original.
                Try
                    Return New Exception(_lastException.Item2, _lastException.Item1)
                Catch ex As Exception
                    Return Nothing
                End Try
            End Get
        End Property

        Public Property PathToTemporaryFiles As String Implements IStorageService(Of T).PathToTemporaryFiles
            Get
                ' Nothing and "" both count as unset. For example, with no own path and a manager
                ' path of "temp", the getter returns "temp".
                If String.IsNullOrEmpty(_pathToTemporaryFiles) Then
                    If _storageManager IsNot Nothing Then
                        Return _storageManager.PathToTemporaryFiles
                    Else
                        Return ""
                    End If
                Else
                    Return _pathToTemporaryFiles
                End If
            End Get
            Set(value As String)
                _pathToTemporaryFiles = value
            End Set
        End Property

        Public ReadOnly Property FileForSerialization As String Implements IStorageService(Of T).FileForSerialization
            Get
                ' The getter above never returns Nothing by itself, so this throw fires only when
                ' the manager's own path is Nothing.
                If PathToTemporaryFiles Is Nothing Then Throw New ArgumentNullException("FileForSerialization failed: PathToTemporaryFiles is not set to an instance of an object ")
                If FileName Is Nothing Then Throw New ArgumentNullException("FileForSerialization failed: FileName is not set to an instance of an object ")

                ' Path.Combine rejects invalid path characters with ArgumentException. Each catch
                ' rewraps the error with the same exception type, so callers filtering on
                ' ArgumentNullException or ArgumentException still match. With an empty path and
                ' FileName "a.xml", the result is the relative path "a.xml".
                Try
                    Return Path.Combine(PathToTemporaryFiles, FileName)
                Catch ex As ArgumentNullException
                    Throw New ArgumentNullException("FileForSerialization failed: Unable to combine PathToTemporaryFiles and FileName. ", ex)
                Catch ex As ArgumentException
                    Throw New ArgumentException("FileForSerialization failed: Unable to combine PathToTemporaryFiles and FileName. ", ex)
                Catch ex As Exception
                    Throw New Exception("FileForSerialization failed: Unable to combine PathToTemporaryFiles and FileName. ", ex)
                End Try
            End Get
        End Property

        ''' <summary>
        ''' The backing field is stored as Object, so the getter and setter rely on implicit Boolean
        ''' conversion.
        ''' </summary>
        Public Property SerializationDisabled As Boolean Implements IStorageService(Of T).SerializationDisabled
            Get
                Return _serializationDisabled
            End Get
            Set(value As Boolean)
                _serializationDisabled = value
            End Set
        End Property

        ''' <summary>
        ''' Returns the file name for the current implementaion of IStorageService.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public MustOverride ReadOnly Property FileName As String Implements IStorageService(Of T).FileName


        ''' <summary>
        ''' Holds the value being persisted. The non-generic Serialize reads it, and the non-generic
        ''' Deserialize and Clear overwrite it.
        ''' </summary>
        Protected MustOverride Property Data As T Implements IStorageService(Of T).Data

#End Region

#Region "Methods: IStoragService(Of T)"

#Region "De-/Serialize Object of T"

        ''' <summary>
        ''' Calls on FileModelStateStorage.Load(Of T)(FileForSerialization).
        ''' </summary>
        ''' <param name="returnValue"></param>
        ''' <returns>Boolean. To show success.</returns>
        ''' <remarks></remarks>
        Public Function Deserialize(ByRef returnValue As T) As Boolean Implements IStorageService(Of T).Deserialize
            ' Cleared first, so a False result always comes with the failure of this call rather
            ' than an older one.
            _lastException = Nothing

            ' Evaluating FileForSerialization may itself throw; every exception is turned into a
            ' False result here instead of reaching the caller. An empty result is possible when
            ' both path and FileName are "".
            Try
                If FileForSerialization Is Nothing OrElse FileForSerialization.Length < 1 Then
                    _lastException = New Tuple(Of Exception, String)(New InvalidOperationException("Failed Deserialzing: FileForSerialization is not valid. Did you set it before calling Deserialize?"), "Failed Deserialzing: FileForSerialization is not valid. Did you set it before calling Deserialize?")
                    returnValue = Nothing
                    Return False
                End If
            Catch ex As ArgumentNullException
                _lastException = New Tuple(Of Exception, String)(ex, "Failed Deserialzing: FileForSerialization is not valid. Did you set it before calling Deserialize?")
                returnValue = Nothing
                Return False
            Catch ex As ArgumentException
                _lastException = New Tuple(Of Exception, String)(ex, "Failed Deserialzing: FileForSerialization is not valid. Did you set it before calling Deserialize?")
                returnValue = Nothing
                Return False
            Catch ex As Exception
                _lastException = New Tuple(Of Exception, String)(ex, "Failed Deserialzing: FileForSerialization is not valid. Did you set it before calling Deserialize?")
                returnValue = Nothing
                Return False
            End Try
            
            Try
                ' Every failure branch below assigns Nothing, so callers get the default of T
                ' whenever False is returned. A missing file therefore clears the caller's value
                ' instead of keeping it.
                returnValue = DataStorageDataContractSerializer(Of T).Load(FileForSerialization)
                Return True
            Catch ex As FileNotFoundException
                returnValue = Nothing
                _lastException = New Tuple(Of Exception, String)(ex, "Failed Deserializing: " & Me.FileForSerialization & " Type: " & GetType(T).FullName)
                Return False
            Catch ex As DirectoryNotFoundException
                returnValue = Nothing
                _lastException = New Tuple(Of Exception, String)(ex, "Failed Deserializing: " & Me.FileForSerialization & " Type: " & GetType(T).FullName)
                Return False
            Catch ex As IOException
                returnValue = Nothing
                _lastException = New Tuple(Of Exception, String)(ex, "Failed Deserializing: " & Me.FileForSerialization & " Type: " & GetType(T).FullName)
                Return False
            Catch ex As SerializationException
                returnValue = Nothing
                _lastException = New Tuple(Of Exception, String)(ex, "Failed Deserializing: " & Me.FileForSerialization & " Type: " & GetType(T).FullName)
                Return False
            Catch ex As InvalidDataContractException
                returnValue = Nothing
                _lastException = New Tuple(Of Exception, String)(ex, "Failed Deserializing: " & Me.FileForSerialization & " Type: " & GetType(T).FullName)
                Return False
            Catch ex As Exception
                returnValue = Nothing
                _lastException = New Tuple(Of Exception, String)(ex, "Failed Deserializing: " & Me.FileForSerialization & " Type: " & GetType(T).FullName)
                Return False
            End Try
        End Function

        Public Function Serialize(value As T) As Boolean Implements IStorageService(Of T).Serialize
            ' Returns success before _lastException is reset, so a disabled service writes nothing
            ' and LastException keeps whatever an earlier call left.
            If SerializationDisabled Then
                Return True
            End If

            _lastException = Nothing

            ' A Nothing value is reported as a failure rather than written, so an existing file is
            ' not overwritten with empty content.
            If value Is Nothing Then
                _lastException = New Tuple(Of Exception, String)(New ArgumentNullException("value is not set to an instance of an object."), "The given value is not set to an instance of an object and cannot be serialized.")
                Return False
            End If

            Try
                If FileForSerialization Is Nothing OrElse FileForSerialization.Length < 1 Then
                    _lastException = New Tuple(Of Exception, String)(New InvalidOperationException("Failed Serialzing: FileForSerialization is not valid. Did you set it before calling Deserialize?"), "Failed Deserialzing: FileForSerialization is not valid. Did you set it before calling Serialize?")
                    Return False
                End If
            Catch ex As ArgumentNullException
                _lastException = New Tuple(Of Exception, String)(ex, "Failed Serialzing: FileForSerialization is not valid. Did you set it before calling Serialize?")
                Return False
            Catch ex As ArgumentException
                _lastException = New Tuple(Of Exception, String)(ex, "Failed Serialzing: FileForSerialization is not valid. Did you set it before calling Serialize?")
                Return False
            Catch ex As Exception
                _lastException = New Tuple(Of Exception, String)(ex, "Failed Serialzing: FileForSerialization is not valid. Did you set it before calling Serialize?")
                Return False
            End Try

            Try
                ' Save writes to a ".tmp" sibling first and only then replaces the target, so a
                ' failure here leaves any previous file in place.
                DataStorageDataContractSerializer(Of T).Save(value, FileForSerialization)
                Return True
            Catch ex As ArgumentNullException
                _lastException = New Tuple(Of Exception, String)(ex, "Failed Serializing: " & Me.FileForSerialization & " Type: " & GetType(T).FullName)
                Return False
            Catch ex As InvalidDataContractException
                _lastException = New Tuple(Of Exception, String)(ex, "Failed Serializing: " & Me.FileForSerialization & " Type: " & GetType(T).FullName)
                Return False
            Catch ex As SerializationException
                _lastException = New Tuple(Of Exception, String)(ex, "Failed Serializing: " & Me.FileForSerialization & " Type: " & GetType(T).FullName)
                Return False
            Catch ex As Exception
                _lastException = New Tuple(Of Exception, String)(ex, "Failed Serializing: " & Me.FileForSerialization & " Type: " & GetType(T).FullName)
                Return False
            End Try
        End Function

#End Region

#Region "Dispose etc"
        ''' <summary>
        ''' Set on the first Dispose call; this base class holds no resources of its own, so
        ''' subclasses overriding Dispose(Boolean) release theirs.
        ''' </summary>
        Private disposedValue As Boolean ' To detect redundant calls

        ' IDisposable
        Protected Overridable Sub Dispose(disposing As Boolean)
            If Not Me.disposedValue Then
            End If
            Me.disposedValue = True
        End Sub

        ''' <summary>
        ''' The manager's Reset calls this on every registered service and every service registered
        ''' for deserialization.
        ''' </summary>
        Public Sub Dispose() Implements IStorageService(Of T).Dispose
            Dispose(True)
        End Sub

#End Region

#End Region

#Region "Methods: IStorageService"

#Region "Cast Statement"

        Public Overridable Function Serialize() As Boolean Implements IStorageService.Serialize
            ' Checked before Data, so a disabled service reports success even when Data is
            ' Nothing.
            If SerializationDisabled Then
                Return True
            End If

            If Data Is Nothing Then
                _lastException = New Tuple(Of Exception, String)(New InvalidOperationException("Failed Serialzing: Data not set to an instance of an object. Nothing to serialze. Did you set it before calling Serialize?"), "Failed Serialzing: Data not set to an instance of an object. Did you set it before calling Serialize?")
                Return False
            End If

            Try
                ' The typed overload catches its own errors; this catch covers exceptions raised
                ' by the Data getter or by an overriding subclass.
                Return Serialize(Data)
            Catch ex As Exception
                _lastException = New Tuple(Of Exception, String)(ex, "Failed Serialzing: " & ex.Message)
                Return False
            End Try
        End Function

        Public Overridable Function Deserialize() As Boolean Implements IStorageService.Deserialize
            Try
                ' Data is passed only as the starting value. The typed Deserialize assigns
                ' returnvalue on each return path, so a failed load leaves Data as Nothing or the
                ' default of T.
                Dim returnvalue As T = Data
                Dim result As Boolean = Deserialize(returnvalue)
                Data = returnvalue
                Return result
            Catch ex As Exception
                _lastException = New Tuple(Of Exception, String)(ex, "Failed Deserialzing: " & ex.Message)
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Overwrites any previously recorded failure; callers outside the serialize paths can use
        ''' it to report errors through LastException.
        ''' </summary>
        Public Sub SetLastException(value As Exception, errorMessage As String) Implements IStorageService.SetLastException
            _lastException = New Tuple(Of Exception, String)(value, errorMessage)
        End Sub

#End Region

        Protected Overridable Sub BeforeSerialize()
        End Sub
        ''' <summary>
        ''' Each hook is implemented privately and forwards to a protected overridable. The hooks
        ''' are reachable only through the interface, while subclasses still customize them by
        ''' overriding.
        ''' </summary>
        Private Sub BeforeSerialize_IStorageService() Implements IStorageService(Of T).BeforeSerialize
            Me.BeforeSerialize()
        End Sub


        ''' <summary>
        ''' The manager passes True when Serialize returned False, including the case where
        ''' BeforeSerialize threw and serialization still ran.
        ''' </summary>
        Protected Overridable Sub AfterSerialize(errorOnSerialize As Boolean)
        End Sub
        Private Sub AfterSerialize_IStorageService(errorOnSerialize As Boolean) Implements IStorageService(Of T).AfterSerialize
            Me.AfterSerialize(errorOnSerialize)
        End Sub


        Protected Overridable Sub BeforeDeserialize()
        End Sub
        Private Sub BeforeDeserialize_IStorageService() Implements IStorageService(Of T).BeforeDeserialize
            Me.BeforeDeserialize()
        End Sub

        ''' <summary>
        ''' Called after every deserialization attempt, including when the manager used a newer
        ''' instance of the same type registered for deserialization. In that case it is called on
        ''' the originally registered service.
        ''' </summary>
        Protected Overridable Sub AfterDeserialize(errorOnDeserialize As Boolean)
        End Sub
        Private Sub AfterDeserialize_IStorageService(errorOnDeserialize As Boolean) Implements IStorageService(Of T).AfterDeserialize
            Me.AfterDeserialize(errorOnDeserialize)
        End Sub


        ''' <summary>
        ''' Called once per service from the manager's InitServices; any exception there is
        ''' collected and then rethrown as a single exception after all services have run.
        ''' </summary>
        Protected Overridable Sub Init()
        End Sub
        Private Sub Init_IStorageService() Implements IStorageService(Of T).Init
            Me.Init()
        End Sub

        Public Overridable Sub Clear() Implements IStorageService.Clear
            ' The manager's ClearAndRemoveAllServices calls this and ignores any exception it
            ' raises.
            Data = Nothing
        End Sub

#End Region

    End Class

End Namespace
