' Entry points for synchronizing library roots: a buffered full sync, a blocking run, a fire call
' and an awaitable run. It also covers watcher start, stop and update, a check for a recent sync,
' and access to its library synchronizer.
Option Strict On
Option Explicit On

Imports LorviLin.Engine.LibraryV2.LibraryRoots
Imports LorviLin.Engine.LibraryV2.Storage.LocalCache

Namespace LibraryV2.Storage.Synchronization
    Public Interface ISyncSystem

        ReadOnly Property LibrarySynchronizer As ILibrarySynchronizer

        Sub BufferFullSync(libraryRoots As IList(Of ILibraryRoot))
        Sub PerformBlockingSynchronizationUntilCompletion(libraryRoots As IList(Of ILibraryRoot))
        Sub FireSynchronization(libraryRoots As IList(Of ILibraryRoot))

        Function PerformSynchronizationUntilCompletionAsync(libraryRoots As IList(Of ILibraryRoot)) As Task
        Sub UpdateWatchers(libraryRoots As IList(Of ILibraryRoot))
        Sub StopWatchers()
        Sub StartWatchers()

        Function CacheHasBeenSynchronizedRecently() As Boolean

    End Interface
End Namespace
