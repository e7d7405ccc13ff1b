Imports System.IO
Imports System.Runtime.Serialization
Imports Valvato.Logix

Namespace DataStorage

    ''' <summary>
    ''' Base class for all StorageManager implementations.
    ''' </summary>
    ''' <remarks>Subclasses MUST register the CatchedExceptions Type for DataContractSerialziation.</remarks>
    Public MustInherit Class AbstractStorageManager
        Implements IStorageManager


#Region "Fields"

        ''' <summary>
        ''' Holds the path of the directory where the manager and the manager’s services will serialize and deserialize to and from.
        ''' </summary>
        ''' <remarks></remarks>
        Private _pathToTemporaryFiles As String

        ''' <summary>
        ''' Holds a collection of storage services.
        ''' </summary>
        ''' <remarks>IMPORTANT: The services shouldn’t be registered inside the Serialziation-call, but instead at app startup… 
        ''' ..otherwise it might be possible that during serialization the type and assembly might change and the serialized file gets garbage.</remarks>
        Private _storageServices As IList(Of IStorageService) = New Generic.List(Of IStorageService)

        ''' <summary>
        ''' Replaced with a fresh instance at the start of every Serialize, Deserialize and
        ''' InitServices run, so it only reports the most recent run.
        ''' </summary>
        Private _catchedExceptions As New SerializeCollectionException

        ''' <summary>
        ''' Substitutes that load data in place of a registered service of the same runtime type.
        ''' </summary>
        Private _servicesForDeserialization As List(Of IStorageService) = New List(Of IStorageService)

#End Region

#Region "Properties"

        ''' <summary>
        ''' Services without a path of their own read this value each time they build their file
        ''' path, so changing it moves their files too.
        ''' </summary>
        Public Property PathToTemporaryFiles As String Implements IStorageManager.PathToTemporaryFiles
            Get
                Return _pathToTemporaryFiles
            End Get
            Set(value As String)
                _pathToTemporaryFiles = value
            End Set
        End Property

        ''' <summary>
        ''' Holds a collection of storage services.
        ''' </summary>
        ''' <remarks>IMPORTANT: The services shouldn’t be registered inside the Serialziation-call, but instead at app startup… 
        ''' ..otherwise it might be possible that during serialization the type and assembly might change and the serialized file gets garbage.</remarks>
        Private ReadOnly Property StorageServices As IList(Of IStorageService)
            Get
                If _storageServices Is Nothing Then
                    _storageServices = New List(Of IStorageService)
                End If
                Return _storageServices
            End Get
        End Property

#End Region

        ''' <summary>
        ''' Adds the givem Service to the _storageServices collection.
        ''' </summary>
        ''' <param name="storageService"></param>
        ''' <remarks>_storageServices will be initiated on run if not done prior. See Property.</remarks>
        Public Sub AddToStorageServices(storageService As IStorageService)
            ' No duplicate check: adding the same service twice makes it save and load twice per
            ' run.
            If _storageServices Is Nothing Then _storageServices = New Generic.List(Of IStorageService)
            _storageServices.Add(storageService)
        End Sub

        Public ReadOnly Property CatchedExceptions As SerializeCollectionException Implements IStorageManager.CatchedExceptions
            Get
                If _catchedExceptions Is Nothing Then
                    _catchedExceptions = New SerializeCollectionException
                End If
                Return _catchedExceptions
            End Get
        End Property

#Region "Methods: IStorageManager"

        ''' <summary>
        ''' Resolve an Servie or Property with the use of TypeResolverServcie resolve out of the Container (Registry). If not found, Register a new Service. Can be used on Property or on IStorageService.
        ''' </summary>
        ''' <typeparam name="T">Type to resolve out of resolver.resolve(Of T)()</typeparam>
        ''' <returns>An Object of Type T or Subtype's of T.</returns>
        ''' <remarks></remarks>
        Public MustOverride Function ResolveAndRegisterStorageService(Of T)() As IStorageService Implements IStorageManager.ResolveAndRegisterStorageService


        ''' <summary>
        ''' Disposes every registered and deserialization service and empties both lists, so
        ''' services must be added again before the next run. The path becomes "", so a service with
        ''' no path of its own then gets FileForSerialization = Path.Combine("", "a.xml") = "a.xml",
        ''' which is relative to the working directory.
        ''' </summary>
        Public Sub Reset() Implements IStorageManager.Reset
            _pathToTemporaryFiles = ""

            _catchedExceptions = New SerializeCollectionException

            If Me._storageServices IsNot Nothing Then
                For Each serv In _storageServices
                    serv.Dispose()
                Next
                Me._storageServices.Clear()
            End If

            If Me._servicesForDeserialization Is Nothing Then Me._servicesForDeserialization = New List(Of IStorageService)
            If Me._servicesForDeserialization IsNot Nothing Then
                For Each serv In _servicesForDeserialization
                    serv.Dispose()
                Next
                Me._servicesForDeserialization.Clear()
            End If
        End Sub

        ''' <summary>
        ''' Invokes Deserialize on all IStorageServices contained in the StorageServices-Property. 
        ''' </summary>
        ''' <returns>Boolean. True if successful</returns>
        ''' <remarks></remarks>
        Public Function Deserialize() As Boolean Implements IStorageManager.Deserialize
            ' Starts a new error report, so errors from earlier runs are dropped.
            _catchedExceptions = New SerializeCollectionException
            If _storageServices Is Nothing Then
                Throw New InvalidOperationException("_storageServices not set to an instance of an object. Did you register any IStorageServices?")
            End If
            Dim hasErr As Boolean = False
         
            ' Each registered service runs BeforeDeserialize, a load and AfterDeserialize in that
            ' order. A failure in one step or one service never stops the others.
            For Each serv In _storageServices
                Dim errOnDeserialization As Boolean = False
                Dim deserialziationServiceFound As Boolean = False

                '' Get recent IStorageServices for deserialzation instead of those stored in file.
                For Each serviceForDeserialization In _servicesForDeserialization
                    Dim typeOfServiceForDeserialization As Type = serviceForDeserialization.GetType()

                    'If types match (don't match if StorageService changed. In that case we just want to serialize into a new object...
                    If serv.GetType() Is typeOfServiceForDeserialization AndAlso deserialziationServiceFound = False Then
                        deserialziationServiceFound = True

                        ' Hooks run on serv while the load runs on the substitute. Errors from
                        ' this branch are recorded against the substitute.
                        Try
                            '' Call BeforeDeserialize regardless off proper deserialization.
                            serv.BeforeDeserialize()
                        Catch ex As Exception
                            hasErr = True
                            CatchedExceptions.AddException(ex, serviceForDeserialization)
                        End Try

                        ' This loads into the substitute, not into serv.
                        errOnDeserialization = Not serviceForDeserialization.Deserialize
                        If errOnDeserialization Then
                            '' Control execution flow by setting boolean after actal deserialziation IF results where negative or if an error occured
                            hasErr = True
                            CatchedExceptions.AddException(serviceForDeserialization.LastException, serviceForDeserialization)
                        End If

                    End If
                Next

                If Not deserialziationServiceFound Then
                    '' Call BeforeDeserialize regardless off proper deserialization.
                    Try
                        serv.BeforeDeserialize()
                    Catch ex As Exception
                        hasErr = True
                        CatchedExceptions.AddException(ex, serv)
                    End Try

                    errOnDeserialization = Not serv.Deserialize
                    If errOnDeserialization Then
                        '' Control execution flow by setting boolean after actal deserialziation IF results where negative or if an error occured
                        hasErr = True
                        CatchedExceptions.AddException(serv.LastException, serv)
                    End If
                End If

                '' Accept Deserialzation of boolean value recalculation, Important for Action Execution Post Deserialization
                Try
                    ' AfterDeserialize is called even when the load failed and gets True in that
                    ' case, so it can reset or repair state.
                    serv.AfterDeserialize(errOnDeserialization)
                Catch ex As Exception
                    hasErr = True
                    CatchedExceptions.AddException(ex, serv)
                End Try

            Next

            ' True only when no hook threw and no load reported failure. Details are in
            ' CatchedExceptions.
            Return Not hasErr
        End Function

        ''' <summary>
        ''' Invokes Serialize on all IStorageServices contained in the StorageServices-Property.
        ''' </summary>
        ''' <returns>Boolean. True if successful.</returns>
        ''' <remarks></remarks>
        Public Overridable Function Serialize() As Boolean Implements IStorageManager.Serialize
            _catchedExceptions = New SerializeCollectionException
            If _storageServices Is Nothing Then
                Throw New InvalidOperationException("_storageServices not set to an instance of an object. Did you register any IStorageServices?")
            End If

            Dim hasErr As Boolean = False
            For Each serv In _storageServices
                '' Call BeforeSerialize regardless off proper serialization.
                Try
                    serv.BeforeSerialize()
                Catch ex As Exception
                    ' With a debugger attached, a BeforeSerialize failure leaves Serialize and the
                    ' remaining services are not saved. Otherwise it is collected and the save
                    ' still runs.
                    If System.Diagnostics.Debugger.IsAttached Then Throw ex
                    hasErr = True
                    CatchedExceptions.AddException(ex, serv)
                End Try

                Dim errOnSerialization As Boolean = False
                ' The save runs even when BeforeSerialize failed.
                errOnSerialization = Not serv.Serialize
                If errOnSerialization Then
                    '' Control execution flow by setting boolean after actual serialization IF results where negative or if an error occured
                    hasErr = True
                    CatchedExceptions.AddException(serv.LastException, serv)
                End If

                '' Accept Serialzation of boolean value recalculation. Important for Action Execution Post Deserialization
                Try
                    ' AfterSerialize is called even when the save failed and gets True in that
                    ' case.
                    serv.AfterSerialize(errOnSerialization)
                Catch ex As Exception
                    hasErr = True
                    CatchedExceptions.AddException(ex, serv)
                End Try

            Next
            Return Not hasErr
        End Function

        ''' <summary>
        ''' This method let's you remove every storage service from the list of registered services - won't be deregistered with the registry! It will only impact the serialization.
        ''' </summary>
        ''' <remarks>Could be used on versions after release to get instance to the current state, enabling persisence storage of data.</remarks>
        Public Sub ClearAndRemoveAllServices() Implements IStorageManager.ClearAndRemoveAllServices
            ' Clear failures are ignored so every service gets cleared. Unlike Reset, services are
            ' not disposed and stay in use elsewhere.
            If _storageServices IsNot Nothing Then
                For Each serv In _storageServices
                    Try
                        serv.Clear()
                    Catch ex As Exception
                    End Try
                Next
                _storageServices.Clear()
            Else
                '' Reset List
                _storageServices = New Generic.List(Of IStorageService)
            End If

            If _servicesForDeserialization IsNot Nothing Then
                For Each serv In _servicesForDeserialization
                    Try
                        serv.Clear()
                    Catch ex As Exception

                    End Try
                Next
                _servicesForDeserialization.Clear()
            Else
                '' Reset List
                _servicesForDeserialization = New Generic.List(Of IStorageService)
            End If
        End Sub

        ''' <summary>
        ''' With the use of TypeResolverServcie resolve all services registered withthe StorageServices-Property, and Replace it with the givem service.
        ''' </summary>
        ''' <typeparam name="T"></typeparam>
        ''' <remarks></remarks>
        Public Sub ReplaceStorageService(Of T)(value As IStorageService, usePathOfManager As Boolean) Implements IStorageManager.ReplaceStorageService

            If value Is Nothing Then Throw New ArgumentNullException("Unable to register given value: object not set to an instance of an object.")

            If _storageServices Is Nothing Then _storageServices = New Generic.List(Of IStorageService)

            ' Matches are collected first because removing from the list while enumerating it
            ' makes the enumerator throw.
            Dim toRemove As New List(Of IStorageService)

            For Each serv As IStorageService In _storageServices
                Try
                    ' TypeOf ... Is T also matches subclasses of T, so every service of T or of a
                    ' derived type is replaced by the one value.
                    If TypeOf serv Is T Then
                        toRemove.Add(serv)
                    End If
                Catch ex As Exception

                End Try
            Next


            For Each serviceToRemove In toRemove
                Try
                    _storageServices.Remove(serviceToRemove)
                Catch ex As Exception
                    '' nop
                End Try
            Next

            ' The path is copied once. For a service based on AbstractStorageService: if the
            ' manager path is "C:\Temp" now and later becomes "D:\Data", the service keeps
            ' "C:\Temp". If it is "" now, the service keeps following the manager.
            If usePathOfManager Then
                value.PathToTemporaryFiles = Me.PathToTemporaryFiles
            End If

            Try
                ' The new service is appended, so it is saved and loaded after the services
                ' registered before it.
                _storageServices.Add(value)
            Catch ex As Exception
                Throw New NotSupportedException("Unable to add service to the manager, see inner exception: " & ex.Message, ex)
            End Try

        End Sub

        ''' <summary>
        ''' Register a Type T to be deserialzed according to DataMember Contract. Data will be stored internally during serialization so that each type gets recreated properly during deserialzation.
        ''' As always ensure to call RegisterServiceForDeserialziation before calling actual deserialization. Else the Type will be deserialized into a generic SderviceObject.
        ''' </summary>
        ''' <typeparam name="T"></typeparam>
        ''' <remarks></remarks>
        Public Sub RegisterServiceForDeserialziation(Of T)(value As IStorageService) Implements IStorageManager.RegisterServiceForDeserialziation
            If Me._servicesForDeserialization Is Nothing Then Me._servicesForDeserialization = New List(Of IStorageService)

            Dim itemToRemove As IStorageService = Nothing
            ' Only the first entry of type T is replaced. Deserialize pairs value with a
            ' registered service by value's runtime type, not by T.
            For Each itm In Me._servicesForDeserialization
                Try
                    If TypeOf itm Is T Then
                        itemToRemove = itm
                        Exit For
                    End If
                Catch ex As Exception

                End Try
            Next
            If itemToRemove IsNot Nothing Then
                Try
                    Me._servicesForDeserialization.Remove(itemToRemove)
                Catch ex As Exception
                End Try
            End If
            Me._servicesForDeserialization.Add(value)
        End Sub

        ''' <summary>
        ''' Remove a service from the list for deserialization process. Doesen't unregister a service. Will still be serialized.
        ''' </summary>
        ''' <typeparam name="T"></typeparam>
        ''' <remarks></remarks>
        Public Sub RemoveRegisteredServiceForDeserialization(Of T)() Implements IStorageManager.RemoveRegisteredServiceForDeserialization
            ' Only the first entry of type T is removed. No match is not an error.
            If Me._servicesForDeserialization Is Nothing Then Me._servicesForDeserialization = New List(Of IStorageService)

            Dim itemToRemove As IStorageService = Nothing
            For Each itm In Me._servicesForDeserialization
                Try
                    If TypeOf itm Is T Then
                        itemToRemove = itm
                        Exit For
                    End If
                Catch ex As Exception

                End Try
            Next
            If itemToRemove IsNot Nothing Then
                Try
                    Me._servicesForDeserialization.Remove(itemToRemove)
                Catch ex As Exception
                End Try
            End If

        End Sub

        ''' <summary>
        ''' Every service's Init runs even after one fails. The single exception thrown afterwards
        ''' carries no details; those are in CatchedExceptions.
        ''' </summary>
        Public Sub InitServices() Implements IStorageManager.InitServices
            _catchedExceptions = New SerializeCollectionException
            If _storageServices Is Nothing Then
                Throw New InvalidOperationException("_storageServices not set to an instance of an object. Did you register any IStorageServices?")
            End If

            Dim hasErr As Boolean = False
            For Each serv In _storageServices
                Try
                    serv.Init()
                Catch ex As Exception
                    hasErr = True
                    _catchedExceptions.AddException(ex, serv)
                End Try

            Next
            If hasErr Then
                Throw New Exception("At least one registered IService threw an exception on its Init() mehtod. See CatchedExceptions for details.")
            End If
        End Sub

#End Region
    End Class

End Namespace
