' Compares the storage units the local cache holds for one library root with the units that root
' reports now, and turns the differences into a CacheChanges. GetCachedChanges loads both lists
' and resets the progress counters. GetCacheChanges then pairs each unit with its counterpart of
' the same DistantPath, in both directions. A cached unit with no counterpart or a different
' ModificationDate is marked for removal. A distant unit with no counterpart or a different date
' is marked for addition under this root. Every unit visited advances a progress message, and the
' counters are shared state that each call resets.
Imports LorviLin.Engine.LibraryV2.LibraryRoots
Imports LorviLin.Engine.LibraryV2.Storage.LocalCache
Imports LorviLin.Engine.LibraryV2.Storage.StoredContent
Imports LorviLin.Common.Helpers
Imports LorviLin.Common.Logging
Imports LorviLin.Engine.LibraryV2.Storage.DistantUnits

Namespace LibraryV2.Storage.Synchronization

    Friend Class LibraryChangeDetector
        ''' <summary>
        ''' Either side may be Nothing when the other list has no unit with the same DistantPath.
        ''' </summary>
        Private Class StorageUnitPair
            Public ReadOnly Property Cached As ICachedStorageUnit
            Public ReadOnly Property Distant As IDistantStorageUnit

            Public Sub New(cached As ICachedStorageUnit, distant As IDistantStorageUnit)
                Me.Cached = cached
                Me.Distant = distant
            End Sub

            ''' <summary>
            ''' A missing side always counts as different; otherwise only the dates are compared. A
            ''' unit whose date changed therefore appears in both the removal and the addition sets.
            ''' </summary>
            Public Function AreDifferent() As Boolean
                Return If(Cached Is Nothing OrElse Distant Is Nothing,
                          True,
                          Cached.ModificationDate <> Distant.ModificationDate)
            End Function
        End Class

        Private ReadOnly _libraryRoot As ILibraryRoot
        Private ReadOnly _synchronizationMessage As ISynchronizationMessage
        Private ReadOnly _localCache As ILocalCache
        ''' <summary>
        ''' Counts every unit of both lists, because each is visited once across the two passes; 3
        ''' cached and 4 distant units give 7 steps.
        ''' </summary>
        Private _totalNumberOfFilesToParse As Integer
        Private _parsedFileIndex As Integer

        Public Sub New(localCache As ILocalCache,
                       libraryRoot As ILibraryRoot,
                       synchronizationMessage As ISynchronizationMessage)
            If localCache Is Nothing Then Throw New ArgumentNullException(NameOf(localCache))
            If libraryRoot Is Nothing Then Throw New ArgumentNullException(NameOf(libraryRoot))
            If synchronizationMessage Is Nothing Then Throw New ArgumentNullException(NameOf(synchronizationMessage))

            _localCache = localCache
            _libraryRoot = libraryRoot
            _synchronizationMessage = synchronizationMessage
        End Sub

        ''' <summary>
        ''' Each GetCachedChanges call rereads both sources and restarts the progress count; the
        ''' second call runs only when the first finds nothing to remove.
        ''' </summary>
        Public Function HasChangedSinceLastSync() As Boolean
            Return GetCachedChanges().UnitsToRemove.Any() OrElse
                GetCachedChanges().UnitsToAdd.Any()
        End Function

        Public Function GetCachedChanges() As CacheChanges
            Dim oldCache = _localCache.GetCachedStorageUnits(_libraryRoot).ToList()
            Dim newStorageUnits = _libraryRoot.GetDistantStorageUnits().ToList()

            _synchronizationMessage.Replace(String.Format(Global.LorviLin.Common.Language.Messages.LibraryV2.Synchronization.ParsingFolder, _libraryRoot.FriendlyName))

            _totalNumberOfFilesToParse = oldCache.Count + newStorageUnits.Count
            _parsedFileIndex = 0

            Return GetCacheChanges(oldCache, newStorageUnits)
        End Function

        Private Function GetCacheChanges(cachedStorageUnits As List(Of ICachedStorageUnit),
                                         distantStorageUnits As List(Of IDistantStorageUnit)) As CacheChanges
            Dim changes As New CacheChanges()

            ' Pairs each cached unit with the distant unit at the same path, for the removal pass.
            Dim localPairs = BuildCorrespondingPairs(cachedStorageUnits,
                                                     distantStorageUnits,
                                                     Function(cached, distant) New StorageUnitPair(cached, distant))
            ' The lambda swaps its arguments so that Cached and Distant still land in the right
            ' slots of the pair.
            Dim remotePairs = BuildCorrespondingPairs(distantStorageUnits,
                                                      cachedStorageUnits,
                                                      Function(distant, cached) New StorageUnitPair(cached, distant))

            ' The pair sequences are lazy Select queries, so pairing happens here during
            ' enumeration. Removals are collected before additions.
            UpdateCacheChanges(localPairs, Sub(pair) changes.UnitsToRemove.Add(pair.Cached))
            UpdateCacheChanges(remotePairs, Sub(pair) changes.UnitsToAdd.Add(pair.Distant, _libraryRoot))

            Log.Info($"Synchronization of Library Root '{_libraryRoot.FriendlyName}': detected {changes.UnitsToAdd.Count} storages to add and {changes.UnitsToRemove.Count} to remove.")

            Return changes
        End Function

        ''' <summary>
        ''' Progress advances for every pair before the test, whether or not it is marked, so the
        ''' index ends equal to the total.
        ''' </summary>
        Private Sub UpdateCacheChanges(pairs As IEnumerable(Of StorageUnitPair), mark As Action(Of StorageUnitPair))
            For Each pair In pairs
                SetCurrentSynchronizationAction()

                If pair.AreDifferent() Then
                    mark.Invoke(pair)
                End If
            Next
        End Sub

        Private Shared Function BuildCorrespondingPairs(Of T1 As IStorageUnit, T2 As IStorageUnit)(units As List(Of T1),
                                                                                                   correspondingUnits As List(Of T2),
                                                                                                   buildPair As Func(Of T1, T2, StorageUnitPair)) As IEnumerable(Of StorageUnitPair)
            ' Built eagerly when the method is called; two corresponding units with the same
            ' DistantPath make ToDictionary throw.
            Dim correspondingUnitsDictionary = correspondingUnits.ToDictionary(Function(unit) unit.DistantPath)
            Return units.[Select](Function(unit)
                                      ' Left as Nothing when TryGetValue finds no match, which
                                      ' AreDifferent treats as a change.
                                      Dim correspondingUnit As T2 = Nothing
                                      correspondingUnitsDictionary.TryGetValue(unit.DistantPath, correspondingUnit)
                                      Return buildPair.Invoke(unit, correspondingUnit)
                                  End Function)
        End Function

        ''' <summary>
        ''' Fills the detail message with the root name, the current step and the total, for example
        ''' step 5 of 7.
        ''' </summary>
        Private Sub SetCurrentSynchronizationAction()
            _parsedFileIndex += 1
            Dim message = String.Format(Global.LorviLin.Common.Language.Messages.LibraryV2.Synchronization.ParsingFolderDetail,
                                        _libraryRoot.FriendlyName,
                                        _parsedFileIndex,
                                        _totalNumberOfFilesToParse)
            _synchronizationMessage.Replace(message)
        End Sub
    End Class

End Namespace
