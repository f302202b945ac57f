' Watches a library root folder and its subfolders for file changes and turns bursts of them into
' single calls of the buffered action obtained from the synchronization poster. Create, change,
' delete and rename events all go to one handler. The handler skips temp files and ignores new
' events while a delay is already pending. A shared flag marks that pending delay; when the delay
' ends, the flag clears and the action runs. Events are raised only after StartWatcher, which also
' retries creation if it failed in the constructor.
Imports System.IO
Imports LorviLin.Common
Imports LorviLin.Common.Extensions
Imports LorviLin.Common.Logging

Namespace LibraryV2.Storage.Synchronization
    ''' <inheritdoc />
    Friend Class FileSystemLibraryWatcher : Implements ILibraryWatcher
        ''' <summary>
        ''' Covers names, attributes, size, write and creation times and security, so most visible
        ''' changes to a file or folder raise an event.
        ''' </summary>
        Private Const NotifyFilter As NotifyFilters = NotifyFilters.FileName Or
                                                      NotifyFilters.DirectoryName Or
                                                      NotifyFilters.Attributes Or
                                                      NotifyFilters.Size Or
                                                      NotifyFilters.LastWrite Or
                                                      NotifyFilters.CreationTime Or
                                                      NotifyFilters.Security
        ''' <summary>
        ''' Nothing when creation failed; StartWatcher tries again.
        ''' </summary>
        Private _watcher As FileSystemWatcher

        Private ReadOnly _eventHandler As Action


        Private Const BufferingDelayInMilliseconds As Integer = 250
        ''' <summary>
        ''' True while a delay is running; events that arrive then are dropped, since the pending
        ''' call will cover them.
        ''' </summary>
        Private _isEventWaitingToBeProcessed As Boolean

        Public ReadOnly Property LibraryRoot As LibraryRoots.ILibraryRoot Implements ILibraryWatcher.LibraryRoot

        Public Sub New(libraryRoot As LibraryRoots.ILibraryRoot, synchronizationPoster As ISynchronizationPoster)
            If libraryRoot Is Nothing Then Throw New ArgumentNullException(NameOf(libraryRoot))
            If synchronizationPoster Is Nothing Then Throw New ArgumentNullException(NameOf(synchronizationPoster))

            Me._LibraryRoot = libraryRoot
            _eventHandler = synchronizationPoster.CreateBufferedAction(libraryRoot)
            _watcher = TryCreateWatcher()
        End Sub

        ''' <summary>
        ''' Creation errors, such as a root path that does not exist, are logged instead of thrown,
        ''' so a bad root does not break construction.
        ''' </summary>
        Private Function TryCreateWatcher() As FileSystemWatcher
            Try
                Return CreateWatcher()
            Catch ex As Exception
                Log.Error($"{_LibraryRoot.Path}:", ex)
                Return Nothing
            End Try
        End Function

        Private Function CreateWatcher() As FileSystemWatcher
            Dim watcher As FileSystemWatcher
            watcher = New FileSystemWatcher(LibraryRoot.Path.PathAsString) With {.IncludeSubdirectories = True, .NotifyFilter = NotifyFilter}
            AddHandler watcher.Changed, AddressOf OnChanged
            AddHandler watcher.Created, AddressOf OnChanged
            AddHandler watcher.Deleted, AddressOf OnChanged
            AddHandler watcher.Renamed, AddressOf OnChanged
            Return watcher
        End Function

        Private Sub OnChanged(sender As Object, e As FileSystemEventArgs)
            ' The handler runs without being awaited, so the watcher's event thread is not held
            ' for the delay; its failures go to a fatal log callback.
            InvokeHandlerIfNeededAsync(e).FireAndForget(Sub(ex) Log.Fatal($"{_LibraryRoot.Path}:", ex))
        End Sub

        Private Shared Function ShouldInvokeHandler(e As FileSystemEventArgs) As Boolean
            Dim isTempFile = Path.GetExtension(e.FullPath) = ".tmp"
            Return Not isTempFile
        End Function

        Friend Sub StartWatcher() Implements ILibraryWatcher.StartWatcher

            If _watcher Is Nothing Then
                _watcher = TryCreateWatcher()
                If _watcher Is Nothing Then Return
            End If

            Log.Debug($"Starting watcher for {_LibraryRoot.FriendlyName}. Full path: {_LibraryRoot.Path}")
            Try
                _watcher.EnableRaisingEvents = True
                Log.Debug($"Watcher started for {_LibraryRoot.FriendlyName}. Full path: {_LibraryRoot.Path}")
            Catch
                Log.Error($"Failed to start watcher for {_LibraryRoot.FriendlyName}. Full path: {_LibraryRoot.Path}")
            End Try
        End Sub

        Public Sub StopWatcher() Implements ILibraryWatcher.StopWatcher
            If _watcher Is Nothing Then Return

            Log.Debug($"Stopping watcher for {_LibraryRoot.FriendlyName}. Full path: {_LibraryRoot.Path}")
            Try
                _watcher.EnableRaisingEvents = False
                Log.Debug($"Watcher stopped for {_LibraryRoot.FriendlyName}. Full path: {_LibraryRoot.Path}")
            Catch
                Log.Error($"Failed to stop watcher for {_LibraryRoot.FriendlyName}. Full path: {_LibraryRoot.Path}")
            End Try
        End Sub

        Private Async Function InvokeHandlerIfNeededAsync(e As FileSystemEventArgs) As Task
            ' For example, events at 0, 100 and 200 ms lead to one action call near 250 ms, while
            ' an event at 300 ms starts a new delay.
            If ShouldInvokeHandler(e) AndAlso Not _isEventWaitingToBeProcessed Then
                Await InvokeHandlerAfterDelayAsync()
            End If
        End Function

        Private Async Function InvokeHandlerAfterDelayAsync() As Task
            ' Set before the await so that events raised during the delay see it and return at
            ' once.
            _isEventWaitingToBeProcessed = True

            Await Task.Delay(BufferingDelayInMilliseconds)

            _isEventWaitingToBeProcessed = False
            _eventHandler.Invoke()
        End Function
    End Class
End Namespace
