' The observable side of library synchronization. It raises events for added units, the end of a
' cache update with its add and delete lists, the end of a sync, status changes and tag changes.
' It also offers a poster factory and a tree callback that takes the same two lists.
Imports LorviLin.Engine.LibraryV2.Storage.LocalCache

Namespace LibraryV2.Storage.Synchronization

    Public Interface ILibrarySynchronizer

        Event StorageUnitAdded(addedStorageUnit As ICachedStorageUnit)
        Event CacheUpdateEnded(toAdd As List(Of ICachedStorageUnit),
                               toDelete As List(Of ICachedStorageUnit))
        Event SyncFinished()
        Event CurrentOperationChanged()
        Event IsSynchronizingChanged()
        Event TagsUpdated()
        ReadOnly Property CurrentOperation As String
        ReadOnly Property IsSynchronizingMultipleLibraryRoot As Boolean
        ReadOnly Property IsSynchronizingSingleLibraryRoot As Boolean
        Function CreateSynchronizationPoster() As ISynchronizationPoster

        Property UpdateTreeCallback As Action(Of List(Of ICachedStorageUnit), List(Of ICachedStorageUnit))

    End Interface

End Namespace
