Imports LorviLin.Engine.LibraryV2.LibraryRoots
Imports LorviLin.Engine.LibraryV2.Settings
Imports LorviLin.Engine.LibraryV2.Storage.LocalCache

Namespace LibraryV2.Storage.Synchronization
    ''' <summary>
    ''' Keeps the local cache in line with the libraries: full synchronizations on request, and
    ''' watchers that post one for a library whenever it changes.
    ''' </summary>
    Friend Class SyncSystem
        Implements ISyncSystem, ILastSynchronization

        Private ReadOnly _localCache As ILocalCache
        Private ReadOnly _librarySynchronizer As LibrarySynchronizer
        Private ReadOnly _synchronizationPoster As ISynchronizationPoster
        Private ReadOnly _libraryWatchers As LibraryWatchersCollection
        Private _hasSynchronized As Boolean

        Public Sub New(localCache As ILocalCache, libraryRootsController As ILibraryRootsController)
            _localCache = localCache
            _librarySynchronizer = New LibrarySynchronizer(localCache, libraryRootsController)
            _synchronizationPoster = _librarySynchronizer.CreateSynchronizationPoster()
            _libraryWatchers = New LibraryWatchersCollection(_synchronizationPoster, Me)
            AddHandler _librarySynchronizer.SyncFinished, Sub() _hasSynchronized = True
        End Sub

        Public ReadOnly Property LibrarySynchronizer As ILibrarySynchronizer Implements ISyncSystem.LibrarySynchronizer
            Get
                Return _librarySynchronizer
            End Get
        End Property

        Public Sub BufferFullSync(libraryRoots As IList(Of ILibraryRoot)) Implements ISyncSystem.BufferFullSync
            _synchronizationPoster.PostForFullSync(libraryRoots)
        End Sub

        Public Sub FireSynchronization(libraryRoots As IList(Of ILibraryRoot)) Implements ISyncSystem.FireSynchronization
            _synchronizationPoster.PostForWatchers(libraryRoots)
        End Sub

        Public Sub PerformBlockingSynchronizationUntilCompletion(libraryRoots As IList(Of ILibraryRoot)) Implements ISyncSystem.PerformBlockingSynchronizationUntilCompletion
            _librarySynchronizer.TrySynchronize(libraryRoots)
        End Sub

        Public Function PerformSynchronizationUntilCompletionAsync(libraryRoots As IList(Of ILibraryRoot)) As Task Implements ISyncSystem.PerformSynchronizationUntilCompletionAsync
            Return Task.Run(Sub() _librarySynchronizer.TrySynchronize(libraryRoots))
        End Function

        Public Sub UpdateWatchers(libraryRoots As IList(Of ILibraryRoot)) Implements ISyncSystem.UpdateWatchers
            _libraryWatchers.Update(libraryRoots)
        End Sub

        Public Sub StopWatchers() Implements ISyncSystem.StopWatchers
            _libraryWatchers.StopWatchers()
        End Sub

        Public Sub StartWatchers() Implements ISyncSystem.StartWatchers
            _libraryWatchers.StartWatchers()
        End Sub

        ''' <summary>
        ''' Once a synchronization has finished, the watchers keep the cache up to date.
        ''' </summary>
        Public Function CacheHasBeenSynchronizedRecently() As Boolean Implements ISyncSystem.CacheHasBeenSynchronizedRecently
            Return _hasSynchronized
        End Function

        Public Function GetDateTimeUtc() As Date Implements ILastSynchronization.GetDateTimeUtc
            Return Date.UtcNow
        End Function

        Public Function GetLastSyncTimeUtc(libraryRootPath As String) As Date Implements ILastSynchronization.GetLastSyncTimeUtc
            Return _localCache.GetLastSyncDateUtc(libraryRootPath)
        End Function
    End Class
End Namespace
