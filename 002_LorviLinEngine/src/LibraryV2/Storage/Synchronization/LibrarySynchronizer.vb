' Brings the local cache of storage units into line with the library roots. TrySynchronize keeps
' only the selected roots that changed since their last recorded sync. It gathers cache changes
' for those roots plus orphans from deleted roots, applies removals first, passes placeholder
' units to the tree callback and then applies additions. It then refreshes the roots, the tags and
' the stored sync dates. Two flags mark a multi-root pass and a single-root scan, and each real
' flip raises IsSynchronizingChanged. Most failures are logged and skipped so the pass can go on,
' and SyncFinished is raised at the end whatever happens.
Imports LorviLin.Common.Logging
Imports LorviLin.Engine.LibraryV2.LibraryRoots
Imports LorviLin.Engine.LibraryV2.Settings
Imports LorviLin.Engine.LibraryV2.Storage.DistantUnits
Imports LorviLin.Engine.LibraryV2.Storage.LocalCache
Imports LorviLin.Engine.LibraryV2.Suggestions
Imports LorviLin.Engine.Tools.Licensing

Namespace LibraryV2.Storage.Synchronization

    Friend Class LibrarySynchronizer
        Implements ILibrarySynchronizer

        Private ReadOnly _localCache As ILocalCache
        Private ReadOnly _libraryRootsController As ILibraryRootsController
        ''' <summary>
        ''' One progress message object is shared with the change applier and the change detector,
        ''' so their updates surface through CurrentOperation.
        ''' </summary>
        Private ReadOnly _synchronizationMessage As ISynchronizationMessage

        Public ReadOnly Property CurrentOperation As String Implements ILibrarySynchronizer.CurrentOperation
            Get
                Return _synchronizationMessage.CurrentMessage
            End Get
        End Property

        Private _isSynchronizingMultipleLibraryRoot As Boolean
        Public Property IsSynchronizingMultipleLibraryRoot As Boolean Implements ILibrarySynchronizer.IsSynchronizingMultipleLibraryRoot
            Get
                Return _isSynchronizingMultipleLibraryRoot
            End Get
            Set(value As Boolean)
                ' The equality guard means IsSynchronizingChanged fires only on a real transition,
                ' so setting True twice raises it once.
                If value = _isSynchronizingMultipleLibraryRoot Then Return
                _isSynchronizingMultipleLibraryRoot = value
                RaiseEvent IsSynchronizingChanged()
                ' The shared message is replaced with Nothing on both the start and the end of a
                ' pass.
                _synchronizationMessage.Replace(Nothing)
            End Set
        End Property

        ''' <summary>
        ''' Optional hook, called once per Synchronize between the removal and addition phases with
        ''' placeholder units and the units being removed; when unset the call is skipped.
        ''' </summary>
        Public Property UpdateTreeCallback As System.Action(Of List(Of ICachedStorageUnit), List(Of ICachedStorageUnit)) Implements ILibrarySynchronizer.UpdateTreeCallback

        Private _isSynchronizingSingleLibraryRoot As Boolean
        Public Property IsSynchronizingSingleLibraryRoot As Boolean Implements ILibrarySynchronizer.IsSynchronizingSingleLibraryRoot
            Get
                Return _isSynchronizingSingleLibraryRoot
            End Get
            Set(value As Boolean)
                If value = _isSynchronizingSingleLibraryRoot Then Return
                _isSynchronizingSingleLibraryRoot = value
                RaiseEvent IsSynchronizingChanged()
                _synchronizationMessage.Replace(Nothing)
            End Set
        End Property

        Public Event StorageUnitAdded(addedStorageUnit As ICachedStorageUnit) Implements ILibrarySynchronizer.StorageUnitAdded
        Public Event CacheUpdateEnded(toAdd As List(Of ICachedStorageUnit), toDelete As List(Of ICachedStorageUnit)) Implements ILibrarySynchronizer.CacheUpdateEnded
        Public Event SyncFinished() Implements ILibrarySynchronizer.SyncFinished
        Public Event CurrentOperationChanged() Implements ILibrarySynchronizer.CurrentOperationChanged
        Public Event IsSynchronizingChanged() Implements ILibrarySynchronizer.IsSynchronizingChanged
        Public Event TagsUpdated() Implements ILibrarySynchronizer.TagsUpdated

        Public Sub New(localCache As ILocalCache, libraryRootsController As ILibraryRootsController)
            If localCache Is Nothing Then
                Throw New ArgumentNullException(NameOf(localCache))
            End If
            If libraryRootsController Is Nothing Then
                Throw New ArgumentNullException(NameOf(libraryRootsController))
            End If
            _localCache = localCache
            _libraryRootsController = libraryRootsController
            ' The lambda is the message's change notifier, so every message update raises
            ' CurrentOperationChanged on this class.
            _synchronizationMessage = New SynchronizationMessage(LorviLin.Common.Language.Messages.LibraryV2.Synchronization.LookingForNewContent, Sub() RaiseEvent CurrentOperationChanged())
        End Sub

        Public Function CreateSynchronizationPoster() As ISynchronizationPoster Implements ILibrarySynchronizer.CreateSynchronizationPoster
            ' The poster receives TrySynchronize as its delegate, so each posted request runs a
            ' full synchronization pass.
            Return New SynchronizationPoster(AddressOf TrySynchronize)
        End Function

        Public Sub TrySynchronize(selectedLibraryRoots As IEnumerable(Of ILibraryRoot))
            Try
                ' The flag is set before any work so listeners see the pass as running, and the
                ' Finally block always clears it.
                IsSynchronizingMultipleLibraryRoot = True

                Dim allLibraryRoots As List(Of ILibraryRoot) = GetAllLibraryRoots()
                ' Only changed roots are rescanned, but allLibraryRoots is still used below for
                ' orphan detection, filling roots and sync dates.
                Dim librariesToSync As List(Of ILibraryRoot) =
                    selectedLibraryRoots.Where(AddressOf LibraryHasChangedSinceLastSync).ToList

                ' Modification dates are read before scanning, so they reflect the state the scan
                ' started from. Two roots with the same path string would make ToDictionary throw,
                ' and the whole pass would then end in the Catch.
                Dim dateByPath = librariesToSync.ToDictionary(
                    Function(l) l.Path.PathAsString,
                    Function(l) l.GetLastModificationDateUtc
                )

                Synchronize(librariesToSync, allLibraryRoots)
                UpdateTags()

                Dim paths = allLibraryRoots.Select(Function(root) root.Path.PathAsString)

                ' This is reached only if everything above succeeded, so a failed pass leaves the
                ' previous sync dates in place.
                _localCache.UpdateLastSyncDate(dateByPath, paths)

            Catch ex As Exception
                ' Any exception that escapes ends the pass here, which skips UpdateTags and the
                ' sync-date update.
                Log.Fatal("Sync Failed", ex)
            Finally
                IsSynchronizingMultipleLibraryRoot = False
                ' Raised after the flag is cleared, on success and failure alike.
                RaiseEvent SyncFinished()
            End Try

        End Sub

        Private Function LibraryHasChangedSinceLastSync(library As ILibraryRoot) As Boolean
            Try
                ' Suggestions libraries are skipped for users who are not admin or integrator.
                If Not OptionSystem.IsAdminOrIntegrator AndAlso library.IsSuggestionsLibrary() Then Return False
                Dim fullName As String = library.Path.PathAsString
                Return library.HasChangedSince(_localCache.GetLastSyncDateUtc(fullName))
            Catch ex As Exception
                ' On error the root counts as unchanged and is left out of this pass.
                Log.Error("Couldn't determine if library has changed since last sync", ex)
            End Try
            Return False
        End Function

        Private Sub Synchronize(selectedLibraryRoots As IEnumerable(Of ILibraryRoot), allLibraryRoots As List(Of ILibraryRoot))
            Log.Info("Synchronization of one or several library roots Started")
            ' Item1 holds the additions and Item2 the removals; see GetSeparatedCacheChanges.
            Dim separatedChanges As (ICacheChanges, ICacheChanges) = GetSeparatedCacheChanges(selectedLibraryRoots, allLibraryRoots)
            Dim changesToAddBeforeScan As ICacheChanges = separatedChanges.Item1
            Dim changesToRemoveBeforeScan As ICacheChanges = separatedChanges.Item2
            Dim cacheChangesApplier As New CacheChangesApplier(_localCache, _synchronizationMessage)

            ' Removals go first. Only Item2 of the result, the removed units, is used later for
            ' the log and the CacheUpdateEnded event.
            Dim removedCachedStorageUnitsBeforeScan As (List(Of ICachedStorageUnit), List(Of ICachedStorageUnit)) = cacheChangesApplier.Apply(changesToRemoveBeforeScan)
            ' Placeholders are built from the pending additions before those are applied, so the
            ' tree can show units still being synchronized.
            Dim fakeCachedStorageUnits = CreateFakeCachedStorageUnits(changesToAddBeforeScan.UnitsToAdd)
            UpdateTreeCallback?.Invoke(fakeCachedStorageUnits, changesToRemoveBeforeScan.UnitsToRemove)

            ' The handler is attached only after the removal phase, so StorageUnitAdded is
            ' forwarded only for units added in the addition phase.
            AddHandler cacheChangesApplier.StorageUnitAdded, AddressOf ForwardStorageUnitAddedEvent
            Dim addedAndRemovedCachedStorageUnits As (List(Of ICachedStorageUnit), List(Of ICachedStorageUnit)) = cacheChangesApplier.Apply(changesToAddBeforeScan)
            ' The added count comes from the addition phase and the removed count from the removal
            ' phase; for example, 3 added and 2 removed logs "3 ... added, 2 removed."
            Log.Info($"{addedAndRemovedCachedStorageUnits.Item1.Count} cached storage unit(s) added, {removedCachedStorageUnitsBeforeScan.Item2.Count} removed.")
            RaiseEvent CacheUpdateEnded(addedAndRemovedCachedStorageUnits.Item1, removedCachedStorageUnitsBeforeScan.Item2)

            ' All roots are filled, not just the synchronized ones.
            FillLibraryRoots(allLibraryRoots)

            Log.Info("Synchronization of one or several library roots Finished")
        End Sub

        Private Function GetSeparatedCacheChanges(libraryRoots As IEnumerable(Of ILibraryRoot), allLibraryRoots As List(Of ILibraryRoot)) As (ICacheChanges, ICacheChanges)
            Dim cacheChanges As CacheChanges = GetLibraryCacheChanges(libraryRoots)
            ' Units cached under roots that no longer exist are merged in as extra removals.
            cacheChanges.Add(GetOrphanCacheChanges(allLibraryRoots))

            ' The removal set copies only UnitsToRemove from the merged changes.
            Dim separatedChangesToRemove = New CacheChanges()
            separatedChangesToRemove.UnitsToRemove.AddRange(cacheChanges.UnitsToRemove)

            Dim separatedChangesToAdd = New CacheChanges()
            ' The addition set copies everything and then clears its removals. For example, merged
            ' changes with 3 adds and 2 removes become an add set of 3 and 0 and a remove set of 0
            ' and 2.
            separatedChangesToAdd.Add(cacheChanges)
            separatedChangesToAdd.UnitsToRemove.Clear()

            Return (separatedChangesToAdd, separatedChangesToRemove)
        End Function

        Private Shared Function CreateFakeCachedStorageUnits(unitsToAdd As Dictionary(Of IDistantStorageUnit, ILibraryRoot)) As List(Of ICachedStorageUnit)
            ' Dummy units and ".jsonlib" files get no placeholder; each placeholder keeps the
            ' unit's name, its distant path and its owning root.
            Return (From newUnit In unitsToAdd
                    Where Not newUnit.Key.IsDummy AndAlso Not newUnit.Key.DistantPath.Extension() = ".jsonlib"
                    Select New CachedStorageUnitBeingSynchronized(newUnit.Key.Name, newUnit.Key.DistantPath, newUnit.Value)).Cast(Of ICachedStorageUnit).ToList()
        End Function

        Private Function GetLibraryCacheChanges(libraryRoots As IEnumerable(Of ILibraryRoot)) As CacheChanges
            Dim cacheChanges As New CacheChanges()

            For Each libraryRoot As ILibraryRoot In libraryRoots
                ' The per-root overload returns Nothing when that root's scan throws, and that
                ' result is passed to Add as is.
                cacheChanges.Add(GetLibraryCacheChanges(libraryRoot))
            Next
            Return cacheChanges
        End Function

        Private Function GetOrphanCacheChanges(allLibraryRoots As IList(Of ILibraryRoot)) As CacheChanges
            Dim cacheChanges As New CacheChanges()
            Dim orphanCaches As List(Of ICachedStorageUnit) = GetOrphanCaches(allLibraryRoots)
            ' GetOrphanCaches returns Nothing on failure, in which case no orphan removals are
            ' added.
            If orphanCaches IsNot Nothing Then
                cacheChanges.UnitsToRemove.AddRange(orphanCaches)
            End If
            Return cacheChanges
        End Function

        Private Function GetOrphanCaches(allLibraryRoots As IList(Of ILibraryRoot)) As List(Of ICachedStorageUnit)
            Try
                ' Any error from the cache query is logged and the sync continues without orphan
                ' removals.
                Return _localCache.GetStorageUnitsInDeletedRoots(allLibraryRoots).ToList()
            Catch ex As Exception
                Log.Error("Couldn't get orphan caches, continuing Sync", ex)
                Return Nothing
            End Try
        End Function

        Private Sub FillLibraryRoots(allLibraryRoots As List(Of ILibraryRoot))
            ' A null list is logged instead of being passed to the cache.
            If allLibraryRoots Is Nothing Then
                Log.Error("No library roots, should only happen in test")
            Else
                Try
                    _localCache.FillLibraryRoots(allLibraryRoots)
                Catch ex As Exception
                    Log.Error("Couldn't fill library roots, continuing Sync", ex)
                End Try
            End If
        End Sub

        Private Function GetLibraryCacheChanges(libraryRoot As ILibraryRoot) As CacheChanges
            Try
                Dim libraryExists = libraryRoot.Accessibility.LibraryExists()
                ' An existing but inaccessible root is not scanned; every cached unit belonging to
                ' it is queued for removal instead.
                If libraryExists AndAlso Not libraryRoot.Accessibility.LibraryIsAccessible() Then
                    'Do not break here, just log, because a cause can be a GPO blocking access to that library root
                    Log.Info($"Do not have permission to view library root {libraryRoot.FriendlyName}, removing. Full path: {libraryRoot.Path}")
                    Dim cacheChangesRemove As New CacheChanges()
                    cacheChangesRemove.UnitsToRemove.AddRange(GetLibraryContent(libraryRoot))
                    Return cacheChangesRemove
                End If

                ' A missing content folder yields empty changes, so that root's cached units are
                ' left untouched.
                If Not libraryExists Then
                    Log.Info($"Content folder of library root {libraryRoot.FriendlyName} does not exist, exiting. Full path: {libraryRoot.Path}")
                    Return New CacheChanges()
                End If

                Return GetAccessibleLibraryChanges(libraryRoot)
            Catch ex As Exception
                Log.Error($"Sync Failed for {libraryRoot.FriendlyName} at {libraryRoot.Path}", ex)
                ' Nothing signals failure for this root to the caller.
                Return Nothing
            End Try

        End Function

        Private Function GetLibraryContent(libraryRoot As ILibraryRoot) As List(Of ICachedStorageUnit)
            ' Ownership is decided by Equals against the given root.
            Return _localCache.Content.
                Where(Function(cachedStorageUnit) cachedStorageUnit.LibraryRoot.Equals(libraryRoot)).
                ToList()
        End Function

        Private Function GetAllLibraryRoots() As List(Of ILibraryRoot)
            Return _libraryRootsController.GetLibraryRoots().ToList()
        End Function

        Private Function GetAccessibleLibraryChanges(libraryRoot As ILibraryRoot) As CacheChanges
            Try
                ' The single-root flag wraps only the change detection. The Finally block clears
                ' it even when detection throws, and that exception then reaches the Catch in the
                ' per-root overload.
                IsSynchronizingSingleLibraryRoot = True
                Dim libraryChangeDetector As New LibraryChangeDetector(_localCache,
                                                                       libraryRoot, _synchronizationMessage)
                Return libraryChangeDetector.GetCachedChanges()
            Finally
                IsSynchronizingSingleLibraryRoot = False
            End Try
        End Function

        Private Sub ForwardStorageUnitAddedEvent(addedStorageUnit As ICachedStorageUnit)
            ' Relays the applier's event so subscribers need only this class.
            RaiseEvent StorageUnitAdded(addedStorageUnit)
        End Sub

        Private Sub UpdateTags()
            ' Tags are refreshed after the cache changes are applied and before the sync dates are
            ' stored.
            _localCache.UpdateTags()
            RaiseEvent TagsUpdated()
        End Sub

    End Class

End Namespace
