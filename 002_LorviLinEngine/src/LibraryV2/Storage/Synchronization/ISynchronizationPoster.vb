' Posts sync work over library roots, either for watchers or for a full sync. It also offers an
' awaitable watcher run and a factory for a buffered action per root.
Imports LorviLin.Engine.LibraryV2.LibraryRoots

Namespace LibraryV2.Storage.Synchronization

    Public Interface ISynchronizationPoster

        Sub PostForWatchers(libraryRoots As IList(Of ILibraryRoot))
        Sub PostForFullSync(libraryRoots As IList(Of ILibraryRoot))

        Function CreateBufferedAction(libraryRoot As ILibraryRoot) As Action

        Function PerformForWatchersAsync(libraryRoots As IList(Of ILibraryRoot)) As Task

    End Interface

End Namespace
