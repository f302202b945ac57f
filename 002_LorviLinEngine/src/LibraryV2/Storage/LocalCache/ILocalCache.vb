' Describes the local library cache as a disposable contract: an observable collection of cached
' storage units, the tags gathered from them, sync dates per library root, and lists of read and
' hidden notifications. Callers add a distant storage unit under a library root and get a cached
' unit back. They can delete by structured path, query by root, distant path or stored item id,
' and search by text. State is persisted through the save methods.
Imports LorviLin.Common.Helpers
Imports LorviLin.Engine.LibraryV2.LibraryRoots
Imports LorviLin.Engine.LibraryV2.Notifications
Imports LorviLin.Engine.LibraryV2.Search
Imports LorviLin.Engine.LibraryV2.Storage.DistantUnits
Imports LorviLin.Engine.LibraryV2.Storage.StoredContent

Namespace LibraryV2.Storage.LocalCache

    Public Interface ILocalCache
        Inherits IDisposable
        ReadOnly Property Content As AsyncObservableCollection(Of ICachedStorageUnit)

        ReadOnly Property IsLocked As Boolean

        Property Tags As HashSet(Of Tag)

        ReadOnly Property LastModificationDateUtc As Date

        ReadOnly Property ReadNotifications As IList(Of INotification)
        ReadOnly Property HiddenNotifications As IList(Of INotification)

        Function GetLastSyncDateUtc(libraryRootPath As String) As Date
        ''' <summary>
        ''' Takes a date for each library root path together with the roots currently configured, so
        ''' new sync dates and the set of roots still in use reach the cache in one call.
        ''' </summary>
        Sub UpdateLastSyncDate(modificationDateUtcByLibraryRoot As Dictionary(Of String, Date),
                               currentLibraryRootPaths As IEnumerable(Of String))

        ''' <summary>
        ''' Updates tags by retrieving existing tags on saved searches, cache items and Document automation (templates + input dynamic texts fields)
        ''' </summary>
        Sub UpdateTags()
        Function GetLibraryRootsContent(libraryRoots As IEnumerable(Of ILibraryRoot)) As IEnumerable(Of ICachedStorageUnit)
        Function GetCachedStorageUnits(libraryRoot As ILibraryRoot) As IEnumerable(Of ICachedStorageUnit)

        Function Delete(distantPath As StructuredPath) As Boolean
        Function Add(storage As IDistantStorageUnit,
                     libraryRoot As ILibraryRoot) As ICachedStorageUnit

        Function GetStorageUnitsInDeletedRoots(libraryRoots As IList(Of ILibraryRoot)) As IEnumerable(Of ICachedStorageUnit)

        Function Search(searchInput As String) As ISearchResults

        Function GetCachedStorageUnit(distantPath As String) As ICachedStorageUnit
        Function GetCachedStorageUnitContainingStoredItem(storedItemId As String) As ICachedStorageUnit

        ''' <summary>
        ''' Generic over the stored item kind: the result maps string ids to cache entries typed for
        ''' T.
        ''' </summary>
        Function GetElementsById(Of T As IStoredItem)() As Dictionary(Of String, ICache(Of T))

        Sub FillLibraryRoots(allLibraryRoots As List(Of ILibraryRoot))

        ''' <summary>
        ''' Saves cache and notifications
        ''' </summary>
        Sub Save()
        Sub Clear()
        Sub SaveReadNotifications()
        Sub SaveHiddenNotifications()
        Sub RefreshReadAndHiddenNotifications()
    End Interface

End Namespace
