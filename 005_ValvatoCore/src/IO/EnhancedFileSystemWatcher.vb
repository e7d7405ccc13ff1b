Imports System.ComponentModel
Imports System.IO
Imports System.Windows
Imports System.Windows.Threading
Imports System.Collections.Generic

Namespace IO

    ''' <summary>
    ''' class wrapping a FileSystemWatcher providing additional events and avoiding additional change raise events
    ''' </summary>
    <DesignerCategory("Code")>
    Public Class EnhancedFileSystemWatcher
        Inherits FileSystemWatcher

        'define events
        Public Shadows Event Changed As FileSystemEventHandler
        ''' <summary>
        ''' These Shadows events carry the filtered stream. Handlers attached through a
        ''' FileSystemWatcher reference still get the raw base events.
        ''' </summary>
        Public Shadows Event Created As FileSystemEventHandler
        Public Shadows Event Deleted As FileSystemEventHandler
        Public Shadows Event Renamed As RenamedEventHandler

        'holds all files to check
        Private _collectionOfChangeTimers As Dictionary(Of String, DispatcherTimer) = New Dictionary(Of String, DispatcherTimer)()

#Region "Constructor"
        ''' <summary>
        ''' initializes a new instance of the class
        ''' </summary>
        ''' <param name="path">path to be watched</param>
        ''' <param name="filter">filter to be watched</param>
        ''' <param name="includeSubdirs">also include subdirectories</param>
        ''' <remarks></remarks>
        Public Sub New(path As String, filter As String, includeSubdirs As Boolean)
            MyBase.New(path, filter)

            ' Pending delay timers are stopped when the watcher is disposed.
            AddHandler Me.Disposed, AddressOf DisposedEvent

            'set the notifyfilters 
            MyBase.NotifyFilter = NotifyFilters.FileName Or NotifyFilters.LastWrite
            'allow raising events 
            MyBase.EnableRaisingEvents = True
            'include subdirectories? 
            MyBase.IncludeSubdirectories = includeSubdirs

            'initiate members which will handle events 
            InitializeMembers()

        End Sub
#End Region

        ''' <summary>
        ''' set file watcher details
        ''' </summary>
        ''' <param name="path">path to watch</param>
        ''' <param name="filter">filter to watch</param>
        ''' <param name="includeSubdirs">also include subdirectories?</param>
        ''' <remarks></remarks>
        Public Sub SetFileWatcherDetails(ByVal path As String, ByVal filter As String, ByVal includeSubdirs As Boolean)
            'set the path of the file 
            MyBase.Path = path
            'set the filter
            MyBase.Filter = filter
            'set the includeSubdirectories
            MyBase.IncludeSubdirectories = includeSubdirs
        End Sub

        ''' <summary>
        ''' disable the file watcher
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub Disable()
            ' Pending delay timers keep running while disabled, so an already queued Changed can
            ' still be raised.
            MyBase.EnableRaisingEvents = False
        End Sub

        ''' <summary>
        ''' enable the file watcher
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub Enable()
            MyBase.EnableRaisingEvents = True
        End Sub

#Region "Member Functions"
        ''' <summary>
        ''' handles the base implementations Created, Changed, Deleted and Renamed events 
        ''' </summary>
        ''' <remarks></remarks>
        Private Sub InitializeMembers()
            ' Handlers are attached only here, after the constructor has set EnableRaisingEvents,
            ' so base events raised before this point are not forwarded.
            AddHandler MyBase.Created, AddressOf OnCreated
            AddHandler MyBase.Changed, AddressOf OnChanged
            AddHandler MyBase.Deleted, AddressOf OnDeleted
            AddHandler MyBase.Renamed, AddressOf OnRenamed
        End Sub

        ''' <summary>
        ''' timertick executes if change timer reached 
        ''' </summary>
        ''' <param name="sender">caller of sub</param>
        ''' <param name="e">timer event args</param>
        ''' <remarks></remarks>
        Private Sub TimerTick(sender As Object, e As EventArgs)
            Dim delayTimer = DirectCast(sender, DispatcherTimer)
            ' The timer fires only once. Its dictionary entry stays until the next event for the
            ' same path removes it.
            delayTimer.IsEnabled = False

            'get the file event args 
            Dim ev = DirectCast(delayTimer.Tag, FileSystemEventArgs)

            ' A change is forwarded only if the file still exists after the delay, so a file
            ' deleted within that second yields no Changed.
            If System.IO.File.Exists(ev.FullPath) Then OnChanged(ev)

        End Sub

        ''' <summary>
        ''' if file was changed before delayed event was processed stop it
        ''' </summary>
        ''' <param name="fullPath"></param>
        ''' <remarks></remarks>
        Private Sub RemoveFromChangedQueue(ByVal fullPath As String)
            ' If the file was previously added by a OnChanged call, stop and remove the timer 
            If _collectionOfChangeTimers.ContainsKey(fullPath) = True Then
                _collectionOfChangeTimers(fullPath).Stop()
                _collectionOfChangeTimers.Remove(fullPath)
            End If
        End Sub

        ''' <summary>
        ''' occurs if file is changed on file watcher
        ''' </summary>
        ''' <param name="sender">calling object</param>
        ''' <param name="e">add. args</param>
        ''' <remarks></remarks>
        Private Sub OnChanged(sender As Object, e As FileSystemEventArgs)

            ' The Changed event when rename then create a file will be raised for every step - Changed event would 
            ' be raised when the file did not exist. Don’t want to listen to those events. 

            RemoveFromChangedQueue(e.FullPath)

            ' 1 second delay won't impact the overall user experience 
            Dim _changedDelayTimer As DispatcherTimer
            ' Each Changed for a path restarts its one-second wait. Events at 0, 0.3 and 0.6
            ' seconds produce one Changed at about 1.6 seconds. The earlier removal is required,
            ' because adding a path already in the dictionary throws.
            Try
                ' The timer runs on the WPF application dispatcher, so the delayed Changed is
                ' raised on the UI thread. Without a current Application the change is dropped.
                _changedDelayTimer = New DispatcherTimer(DispatcherPriority.Background, Application.Current.Dispatcher)
            Catch
                'could not raise event for any reason - reasons currently unknown
                Return
            End Try
            ' add to the collection - the event args are passed to the timer through its Tag
            _collectionOfChangeTimers.Add(e.FullPath, _changedDelayTimer)
            _changedDelayTimer.Tag = e ' FileSystemEventArgs 
            AddHandler _changedDelayTimer.Tick, AddressOf TimerTick
            _changedDelayTimer.Interval = TimeSpan.FromSeconds(1)
            _changedDelayTimer.IsEnabled = True
        End Sub

        ''' <summary>
        ''' occurs if file was created on file watcher
        ''' </summary>
        ''' <param name="sender">calling object</param>
        ''' <param name="e">add. args</param>
        ''' <remarks></remarks>
        Private Sub OnCreated(sender As Object, e As FileSystemEventArgs)
            ' Created cancels a pending Changed for the path and is forwarded at once, without
            ' delay.
            RemoveFromChangedQueue(e.FullPath)
            OnCreated(e)
        End Sub

        ''' <summary>
        ''' occurs if file was deleted on file watcher
        ''' </summary>
        ''' <param name="sender">calling object</param>
        ''' <param name="e">add. args</param>
        ''' <remarks></remarks>
        Private Sub OnDeleted(sender As Object, e As FileSystemEventArgs)
            ' Deleted cancels a pending Changed for the path and is forwarded at once.
            RemoveFromChangedQueue(e.FullPath)
            OnDeleted(e)
        End Sub

        ' This is important since it will cause any file changed queued for processing to be "forgotten".
        ' Especially in the case where a directory is renamed - since the files were not renamed, It 
        ' doesn’t make sense to forward their events. 
        ''' <summary>
        ''' occurs if file was renamed on the file watcher
        ''' </summary>
        ''' <param name="sender">calling object</param>
        ''' <param name="e">add. args</param>
        ''' <remarks></remarks>
        Private Sub OnRenamed(sender As Object, e As RenamedEventArgs)
            ' Only a pending Changed under the new path, e.FullPath, is cancelled.
            RemoveFromChangedQueue(e.FullPath)
            OnRenamed(e)
        End Sub


        ''' <summary>
        ''' handles the Dispose events of FileSystemWatcher (disposes delayed events)
        ''' </summary>
        ''' <param name="sender">object which calls event</param>
        ''' <param name="e">event arguments</param>
        ''' <remarks></remarks>
        Private Sub DisposedEvent(sender As Object, e As EventArgs)
            Try

                ' Stop delayed events 
                For Each value In _collectionOfChangeTimers.Values
                    ' Timers are only stopped here; the dictionary keeps its entries.
                    value.Stop()
                Next

            Catch

            End Try
        End Sub

#Region "Protected Methods applied for events"
        ''' <summary>
        ''' On changed
        ''' </summary>
        ''' <param name="e"></param>
        ''' <remarks></remarks>
        Protected Overridable Sub OnChanged(e As FileSystemEventArgs)
            ' Events are raised only through these methods, so an override that skips the base
            ' call suppresses the event.
            RaiseEvent Changed(Me, e)
        End Sub

        ''' <summary>
        ''' On created
        ''' </summary>
        ''' <param name="e"></param>
        ''' <remarks></remarks>
        Protected Overridable Sub OnCreated(e As FileSystemEventArgs)
            RaiseEvent Created(Me, e)
        End Sub

        ''' <summary>
        ''' On deleted
        ''' </summary>
        ''' <param name="e"></param>
        ''' <remarks></remarks>
        Protected Overridable Sub OnDeleted(e As FileSystemEventArgs)
            RaiseEvent Deleted(Me, e)
        End Sub

        ''' <summary>
        ''' On renamed
        ''' </summary>
        ''' <param name="e"></param>
        ''' <remarks></remarks>
        Protected Overridable Sub OnRenamed(e As RenamedEventArgs)
            RaiseEvent Renamed(Me, e)
        End Sub
#End Region


#End Region

    End Class
End Namespace
