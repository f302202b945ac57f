' Keeps a local on-disk cache of storage units in three parts: a map from unit Guids to distant
' locations (LocalCacheMap), one folder per unit named by its Guid, and a search index that
' Indexer writes and Searcher reads. The constructor builds the cache. If that fails, it wipes the
' folder and tries once more. If the index writer lock cannot be taken, _indexer stays Nothing and
' the cache is read-only, so Add, Delete and Save log an error and return without writing. Add and
' Delete keep the unit folder, the index, the map and the in-memory Content collection in step.
Imports System.IO
Imports Lucene.Net.Store
Imports LorviLin.Common
Imports LorviLin.Common.Extensions
Imports LorviLin.Common.FileIO
Imports LorviLin.Common.Helpers
Imports LorviLin.Common.Language
Imports LorviLin.Common.Logging
Imports LorviLin.Engine.LibraryV2.LibraryRoots
Imports LorviLin.Engine.LibraryV2.Search
Imports LorviLin.Engine.LibraryV2.Storage.DistantUnits
Imports LorviLin.Engine.LibraryV2.Storage.StoredContent
Imports LorviLin.Engine.LibraryV2.Storage.StoredContent.Deserialization
Namespace LibraryV2.Storage.LocalCache
    Public Class LocalCache
        Implements ILocalCache

        ''' <summary>
        ''' Root of the cache. Each unit folder is a direct child named by its Guid, and Clear
        ''' deletes this whole folder.
        ''' </summary>
        Private ReadOnly _folder As DirectoryInfo
        ''' <summary>
        ''' Left as Nothing when the Lucene write lock is held elsewhere. IsLocked reads this field
        ''' as the read-only flag.
        ''' </summary>
        Private _indexer As Indexer
        Private _searcher As Searcher
        Private _storageUnitMap As ILocalCacheMap

        Public ReadOnly Property IsLocked As Boolean Implements ILocalCache.IsLocked
            Get
                Return _indexer Is Nothing
            End Get
        End Property

        Public Property Content As AsyncObservableCollection(Of ICachedStorageUnit) Implements ILocalCache.Content

        Public Property Tags As HashSet(Of Tag) Implements ILocalCache.Tags

        Public ReadOnly Property LastModificationDateUtc As DateTime Implements ILocalCache.LastModificationDateUtc
            Get
                Return _storageUnitMap.GetLastWriteTimeUtc()
            End Get
        End Property

        Public ReadOnly Property ReadNotifications As IList(Of Notifications.INotification) Implements ILocalCache.ReadNotifications
            Get
                Return _storageUnitMap.ReadNotifications
            End Get
        End Property

        Public ReadOnly Property HiddenNotifications As IList(Of Notifications.INotification) Implements ILocalCache.HiddenNotifications
            Get
                Return _storageUnitMap.HiddenNotifications
            End Get
        End Property

        Friend Sub New(cacheFolder As DirectoryInfo)
            _folder = cacheFolder
            ' Throws ErrorMessageException if initialization fails twice.
            SafeInitializeCache()
        End Sub


        Private Sub SafeInitializeCache()
            Try
                InitializeCache()
            Catch ex As Exception
                Log.Error("Creation of the local cache failed, deleting all cached content and retrying.", ex)
                '  in case of error we try to reinitialize the cache (after deleting everything)
                Clear()
                Try
                    InitializeCache()
                Catch retryException As Exception
                    ' The cache is wiped again before throwing so that no half-built cache stays
                    ' on disk.
                    Clear()
                    Throw New Common.Exceptions.ErrorMessageException(Messages.LibraryV2.CacheCorrupted, retryException)
                End Try
            End Try
        End Sub

        ''' <summary>
        ''' initialize the cache
        ''' </summary>
        ''' <remarks>This method need to be separated from SafeInitializeCache to provide recursive retries of initialization</remarks>
        Private Sub InitializeCache()
            Try
                ' Only a lock failure is tolerated here. Any other exception propagates to
                ' SafeInitializeCache, which triggers the wipe-and-retry.
                _indexer = New Indexer(_folder)
            Catch ex As LockObtainFailedException
                Log.Error("Could not acquire lock for local cache. Library is read-only.")
            End Try

            ' Order matters: the map must exist before GetContent reads ids, Content must be
            ' filled before the searcher receives Me, and reindexing needs both the searcher and
            ' Content.
            _storageUnitMap = New LocalCacheMap(_folder)
            ' Building the content can delete map entries whose unit folder is missing on disk
            ' (see TryCreateCachedStorageUnit).
            Content = New AsyncObservableCollection(Of ICachedStorageUnit)(GetContent())
            Tags = New HashSet(Of Tag)
            _searcher = New Searcher(_folder, Me)
            RemoveUnindexedCacheFolders()
            ReindexIfRequiredAndPossible()
        End Sub

        Private Sub RemoveUnindexedCacheFolders()
            Dim localCacheMapIds As HashSet(Of Guid) = New HashSet(Of Guid)(_storageUnitMap.GetIds())
            ' Matches Guid-shaped folder names. Any such folder whose id is absent from the map is
            ' deleted, which removes unit folders left behind by failed or interrupted writes.
            Dim unknownDirs As List(Of DirectoryInfo) = _folder.EnumerateDirectories("????????-????-????-????-????????????").Where(Function(dir) Not localCacheMapIds.Contains(Guid.Parse(dir.Name))).ToList
            unknownDirs.ForEach(Sub(dir) dir.SaferDeleteFolderAndContent())
        End Sub

        Private Sub ReindexIfRequiredAndPossible()
            ' A read-only instance never rebuilds the index, even when the searcher asks for it.
            If _searcher.RequiresReindex AndAlso Not IsLocked Then
                ' Everything is removed first so stale documents cannot survive. Then each loaded
                ' unit is indexed again, and the TryUpdate results are not checked.
                _indexer.RemoveAll()
                For Each unit In Content
                    _indexer.TryUpdate(unit)
                Next
            End If
        End Sub

        Public Function GetLastSyncDateUtc(libraryRootPath As String) As DateTime Implements ILocalCache.GetLastSyncDateUtc
            Return _storageUnitMap.GetLastSyncDateUtc(libraryRootPath)
        End Function

        Public Sub UpdateLastSyncDate(modificationDateUtcByLibraryRoot As Dictionary(Of String, DateTime), currentLibraryRootPaths As IEnumerable(Of String)) Implements ILocalCache.UpdateLastSyncDate
            ' Each given root's date is stored, dates for roots not in currentLibraryRootPaths are
            ' dropped, and the map is saved once at the end.
            For Each libraryRoot In modificationDateUtcByLibraryRoot.Keys
                _storageUnitMap.UpdateLastSyncDate(libraryRoot, modificationDateUtcByLibraryRoot(libraryRoot))
            Next
            _storageUnitMap.CleanLastSyncDateForOtherRoots(currentLibraryRootPaths)
            _storageUnitMap.Save()
        End Sub

        Public Sub UpdateTags() Implements ILocalCache.UpdateTags
            ' Replaces the set with the union of tags from every item of every unit. The HashSet
            ' collapses duplicate tags.
            Tags = Content.SelectMany(Function(csu) csu.CachedItems.SelectMany(Function(i) i.StoredItem.Tags.Tags)).ToHashSet
        End Sub

        Public Function GetLibraryRootsContent(libraryRoots As IEnumerable(Of ILibraryRoot)) As IEnumerable(Of ICachedStorageUnit) Implements ILocalCache.GetLibraryRootsContent
            Return Content.Where(Function(unit) libraryRoots.Contains(unit.LibraryRoot))
        End Function

        Public Function GetCachedStorageUnits(libraryRoot As ILibraryRoot) As IEnumerable(Of ICachedStorageUnit) Implements ILocalCache.GetCachedStorageUnits
            Return Content.Where(Function(unit) unit.LibraryRoot.Equals(libraryRoot))
        End Function

        Public Function GetStorageUnitsInDeletedRoots(libraryRoots As IList(Of ILibraryRoot)) As IEnumerable(Of ICachedStorageUnit) Implements ILocalCache.GetStorageUnitsInDeletedRoots
            ' Returns units whose root equals none of the given roots, that is, units belonging to
            ' roots that are no longer configured.
            Return Content.Where(Function(unit) Not libraryRoots.Any(Function(libraryRoot) unit.LibraryRoot.Equals(libraryRoot)))
        End Function

        Public Function Add(distantStorageUnit As IDistantStorageUnit, libraryRoot As ILibraryRoot) As ICachedStorageUnit Implements ILocalCache.Add
            If IsLocked Then
                Log.Error("Could not add file. Writer is not available for local cache.")
                Return Nothing
            End If

            Try
                ' The same new Guid names both the unit folder and the map entry.
                Dim unitId As Guid = Guid.NewGuid()
                Dim unitPath As String = GetCachedStorageUnitPath(unitId)

                '  the location is required to extract the stored item summary
                Dim location = New DistantFileInformation(distantStorageUnit, libraryRoot)

                ' A Nothing result means no unit could be extracted, and nothing is recorded in
                ' the map or Content.
                Dim newUnit = distantStorageUnit.ExtractCachedStorageUnit(unitId, unitPath, location)
                If newUnit Is Nothing Then Return Nothing

                ' The unit is indexed before anything else records it. On failure, its folder is
                ' deleted and the map and Content stay untouched.
                Dim isAdded = _indexer.TryUpdate(newUnit)
                If Not isAdded Then
                    FileDeleter.TrySaferDeleteFolderAndContent(unitPath)
                    Return Nothing
                End If

                _storageUnitMap.Add(location, unitId)
                Content.Add(newUnit)
                Return newUnit

            Catch ex As Exception
                ' Any exception yields Nothing. A folder left behind has no map entry, so
                ' RemoveUnindexedCacheFolders deletes it on the next start.
                Log.Error($"Add failed for distantStorageUnit {distantStorageUnit?.DistantPath}", ex)
                Return Nothing
            End Try
        End Function

        Public Function Delete(distantPath As StructuredPath) As Boolean Implements ILocalCache.Delete
            If IsLocked Then
                Log.Error("Could not delete file. Writer is not available for local cache.")
                Return False
            End If
            ' Declared outside the Try so the Catch can report it. It stays Guid.Empty if GetId
            ' throws.
            Dim unitId As Guid
            Try
                unitId = _storageUnitMap.GetId(distantPath)

                Dim unitPath As String = GetCachedStorageUnitPath(unitId)
                ' The map entry and folder go first, then the index and Content. If Single finds
                ' zero or several matches, it throws after the map entry is already gone, and the
                ' method returns False.
                _storageUnitMap.Delete(distantPath)
                FileDeleter.TrySaferDeleteFolderAndContent(unitPath)
                Dim removedUnit As ICachedStorageUnit = Content.Single(Function(storageUnit) storageUnit.Id = unitId)
                _indexer.Remove(removedUnit)
                Content.Remove(removedUnit)
                Return True

            Catch ex As Exception
                ' Guid.Empty means the id lookup itself failed.
                Dim guidString As String = If(unitId = Guid.Empty, "missing guid", unitId.ToString())
                Log.Error($"Delete failed for ""{guidString}"" (distant path ""{distantPath}"")", ex)
                Return False
            End Try
        End Function

        Public Function Search(searchInput As String) As ISearchResults Implements ILocalCache.Search
            Return _searcher.Search(searchInput)
        End Function

        Private Function GetContent() As IEnumerable(Of ICachedStorageUnit)
            Dim guids As List(Of Guid) = _storageUnitMap.GetIds().ToList()
            ' Units that could not be built come back as Nothing and are filtered out.
            Dim cachedUnits = guids.Select(AddressOf TryCreateCachedStorageUnit)
            Return cachedUnits.Where(Function(unit) unit IsNot Nothing)
        End Function

        Private Function TryCreateCachedStorageUnit(unitId As Guid) As ICachedStorageUnit
            Dim location As DistantFileInformation = _storageUnitMap.GetDistantInformation(unitId)
            ' Dummy units are built from the location alone and need no folder on disk.
            If location.StructuredPath.FileNameWithoutExtension() = DummyDistantStorageUnit.DummyNameWithoutExtension Then
                Return New DummyCachedStorageUnit(location, unitId)
            End If

            Dim unitPath As String = GetCachedStorageUnitPath(unitId)
            Dim unitFolder As New DirectoryInfo(unitPath)
            ' The map entry is removed in memory only. It is persisted by a later Save.
            If Not unitFolder.Exists Then
                Log.Error($"local folder {unitPath} was found in the cache but doesn't exists on disk, removing it from the cache.")
                _storageUnitMap.Delete(unitId)
                Return Nothing
            End If

            ' Can return Nothing, which GetContent drops.
            Dim newFileInfo = CachedStorageUnit.TryBuild(unitFolder, location, New StoredContentDeserializer())
            Return newFileInfo
        End Function

        Private Function GetCachedStorageUnitPath(unitId As Guid) As String
            ' The default Guid format (8-4-4-4-12 characters) gives "<cache folder>\<guid>", which
            ' is the shape matched in RemoveUnindexedCacheFolders.
            Return Path.Combine(_folder.FullName, unitId.ToString())
        End Function

        Public Function GetCachedStorageUnit(distantPath As String) As ICachedStorageUnit Implements ILocalCache.GetCachedStorageUnit
            ' The path comparison ignores case. SingleOrDefault throws if two units share the same
            ' path.
            Return Content.SingleOrDefault(Function(unit) String.Equals(unit.DistantPath.PathAsString, distantPath, StringComparison.OrdinalIgnoreCase))
        End Function

        Public Function GetCachedStorageUnitContainingStoredItem(storedItemId As String) As ICachedStorageUnit Implements ILocalCache.GetCachedStorageUnitContainingStoredItem
            ' Returns the first unit holding an item with that id, or Nothing.
            Return Content.FirstOrDefault(Function(csu) csu.CachedItems.Any(Function(ci) ci.StoredItem.Id = storedItemId))
        End Function


        Public Function GetElementsById(Of T As IStoredItem)() As Dictionary(Of String, ICache(Of T)) Implements ILocalCache.GetElementsById
            ' DistinctBy keeps the first item per id, so items repeated across units do not make
            ' ToDictionary throw.
            Return Content.SelectMany(Function(storageUnit) storageUnit.CachedItems).
                    OfType(Of ICache(Of T)).DistinctBy(Function(cachedItem) cachedItem.StoredItem.Id).ToDictionary(Function(cachedItem) cachedItem.StoredItem.Id)
        End Function

        Public Sub FillLibraryRoots(allLibraryRoots As List(Of ILibraryRoot)) Implements ILocalCache.FillLibraryRoots
            ' Throws if two roots share an unexpanded path. Each unit is then re-pointed to the
            ' root object with the same unexpanded path, and units without a match keep their
            ' current root.
            Dim rootsPath As Dictionary(Of String, ILibraryRoot) = allLibraryRoots.ToDictionary(Function(libRoot) libRoot.UnexpandedPath)
            For Each unit In Content
                Dim rootPath As String = unit.LibraryRoot.UnexpandedPath
                Dim newLibraryRoot As ILibraryRoot = Nothing
                If rootPath IsNot Nothing AndAlso rootsPath.TryGetValue(rootPath, newLibraryRoot) Then
                    unit.LibraryRoot = newLibraryRoot
                End If
            Next
        End Sub

        Public Sub Save() Implements ILocalCache.Save
            If IsLocked Then
                Log.Error("Could not perform save. Writer is not available for local cache.")
                Return
            End If
            ' The index is saved before the map.
            _indexer.Save()
            _storageUnitMap.Save()
        End Sub

        Public Sub Clear() Implements ILocalCache.Clear
            ' After Clear, the map, indexer and searcher are unusable until InitializeCache runs
            ' again. Disposing them before the folder is deleted releases their files.
            _storageUnitMap = Nothing
            _indexer?.Dispose()
            _searcher?.Dispose()
            _folder.SaferDeleteFolderAndContent()
        End Sub

        Public Sub SaveReadNotifications() Implements ILocalCache.SaveReadNotifications
            ' Persists the read-notification list held by the map.
            _storageUnitMap.SaveReadNotifications()
        End Sub

        Public Sub SaveHiddenNotifications() Implements ILocalCache.SaveHiddenNotifications
            ' Persists the hidden-notification list held by the map.
            _storageUnitMap.SaveHiddenNotifications()
        End Sub

        Public Sub Dispose() Implements ILocalCache.Dispose
            ' The indexer is Nothing in read-only mode, so it is disposed conditionally. The
            ' searcher is disposed unconditionally.
            _indexer?.Dispose()
            _searcher.Dispose()
        End Sub

        Public Sub RefreshReadAndHiddenNotifications() Implements ILocalCache.RefreshReadAndHiddenNotifications
            ' Reloads the read and hidden notification lists through the map.
            _storageUnitMap.RefreshReadAndHiddenNotifications()
        End Sub
    End Class
End Namespace
