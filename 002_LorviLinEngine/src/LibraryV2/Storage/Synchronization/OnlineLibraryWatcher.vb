Imports System.Timers
Imports LorviLin.Common.Logging
Imports LorviLin.Engine.LibraryV2.LibraryRoots

Namespace LibraryV2.Storage.Synchronization
    ''' <summary>
    ''' An online library sends no change events, so it is polled: a synchronisation is posted
    ''' when the root was last synchronised longer ago than the poll interval.
    ''' </summary>
    Friend Class OnlineLibraryWatcher : Implements ILibraryWatcher
        Private Shared ReadOnly PollInterval As TimeSpan = TimeSpan.FromMinutes(5)

        Private ReadOnly _timer As Timer
        Private ReadOnly _eventHandler As Action
        Private ReadOnly _lastSynchronization As ILastSynchronization

        Public ReadOnly Property LibraryRoot As ILibraryRoot Implements ILibraryWatcher.LibraryRoot

        Public Sub New(libraryRoot As OnlineLibraryRoot, synchronizationPoster As ISynchronizationPoster, lastSynchronization As ILastSynchronization)
            If libraryRoot Is Nothing Then Throw New ArgumentNullException(NameOf(libraryRoot))
            If synchronizationPoster Is Nothing Then Throw New ArgumentNullException(NameOf(synchronizationPoster))

            Me._LibraryRoot = libraryRoot
            _lastSynchronization = lastSynchronization
            _eventHandler = synchronizationPoster.CreateBufferedAction(libraryRoot)
            _timer = New Timer(PollInterval.TotalMilliseconds)
            AddHandler _timer.Elapsed, AddressOf OnElapsed
        End Sub

        Private Sub OnElapsed(sender As Object, e As ElapsedEventArgs)
            Try
                Dim lastSync = _lastSynchronization.GetLastSyncTimeUtc(_LibraryRoot.Path.PathAsString)
                If _lastSynchronization.GetDateTimeUtc() - lastSync >= PollInterval Then _eventHandler.Invoke()
            Catch ex As Exception
                Log.Error($"{_LibraryRoot.Path}:", ex)
            End Try
        End Sub

        Public Sub StartWatcher() Implements ILibraryWatcher.StartWatcher
            Log.Debug($"Starting watcher for {_LibraryRoot.FriendlyName}. Full path: {_LibraryRoot.Path}")
            _timer.Start()
        End Sub

        Public Sub StopWatcher() Implements ILibraryWatcher.StopWatcher
            Log.Debug($"Stopping watcher for {_LibraryRoot.FriendlyName}. Full path: {_LibraryRoot.Path}")
            _timer.Stop()
        End Sub
    End Class
End Namespace
