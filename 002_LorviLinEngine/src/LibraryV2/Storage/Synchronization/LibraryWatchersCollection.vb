' Keeps a list of watchers, one per library root, and starts or stops them all together. Update
' matches each incoming root to a watcher with Equals, builds one when none matches, copies a
' changed FriendlyName onto the matched root, then drops watchers whose root is no longer listed.
' Every watcher built shares the poster and last-synchronization objects given to the constructor.
Imports LorviLin.Engine.LibraryV2.LibraryRoots

Namespace LibraryV2.Storage.Synchronization
    Friend Class LibraryWatchersCollection
        Private ReadOnly _synchronizationPoster As ISynchronizationPoster
        Private ReadOnly _lastSynchronization As ILastSynchronization

        Public Sub New(synchronizationPoster As ISynchronizationPoster, lastSynchronization As ILastSynchronization)
            If synchronizationPoster Is Nothing Then Throw New ArgumentNullException("synchronizationPoster")
            If lastSynchronization Is Nothing Then Throw New ArgumentNullException("lastSynchronization")

            _synchronizationPoster = synchronizationPoster
            _lastSynchronization = lastSynchronization
        End Sub

        Public ReadOnly Property LibraryWatchers As List(Of ILibraryWatcher) = New List(Of ILibraryWatcher)

        Public Sub StartWatchers()
            For Each watcher As ILibraryWatcher In LibraryWatchers
                watcher.StartWatcher()
            Next
        End Sub

        Public Sub StopWatchers()
            For Each watcher As ILibraryWatcher In LibraryWatchers
                watcher.StopWatcher()
            Next
        End Sub

        Public Sub Update(libraryRoots As IList(Of ILibraryRoot))
            For Each libraryRoot As ILibraryRoot In libraryRoots
                Dim libraryWatcher As ILibraryWatcher = LibraryWatchers.FirstOrDefault(Function(p) p.LibraryRoot.Equals(libraryRoot))

                If libraryWatcher Is Nothing Then
                    ' A new watcher is only added to the list, not started, so StartWatchers must
                    ' run for it to watch.
                    libraryWatcher = BuildLibraryWatcher(libraryRoot)
                    LibraryWatchers.Add(libraryWatcher)
                ElseIf Not libraryWatcher.LibraryRoot.FriendlyName = libraryRoot.FriendlyName Then
                    ' Renaming in place keeps the existing watcher instead of replacing it.
                    libraryWatcher.LibraryRoot.FriendlyName = libraryRoot.FriendlyName
                End If
            Next

            ' This runs after the loop, so watchers added above stay; any watcher whose root is
            ' not in libraryRoots is removed.
            LibraryWatchers.RemoveAll(Function(p) Not libraryRoots.Contains(p.LibraryRoot))
        End Sub

        Private Function BuildLibraryWatcher(libraryRoot As ILibraryRoot) As ILibraryWatcher
            ' Only an OnlineLibraryRoot gets an OnlineLibraryWatcher, which also needs the
            ' last-synchronization record; any other root is watched on the file system.
            Dim onlineLibraryRoot As OnlineLibraryRoot = TryCast(libraryRoot, OnlineLibraryRoot)

            If onlineLibraryRoot Is Nothing Then
                Return New FileSystemLibraryWatcher(libraryRoot, _synchronizationPoster)
            End If

            Return New OnlineLibraryWatcher(onlineLibraryRoot, _synchronizationPoster, _lastSynchronization)
        End Function
    End Class
End Namespace
