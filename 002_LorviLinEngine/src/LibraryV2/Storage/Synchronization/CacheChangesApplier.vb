Imports LorviLin.Common.Language
Imports LorviLin.Common.Logging
Imports LorviLin.Engine.LibraryV2.Storage.LocalCache

Namespace LibraryV2.Storage.Synchronization
    ''' <summary>
    ''' Brings the local cache in line with the changes found in the libraries: the units to
    ''' remove leave it, then the units to add are downloaded into it, one by one, telling the
    ''' progress through the synchronization message.
    ''' </summary>
    Friend Class CacheChangesApplier
        Private ReadOnly _localCache As ILocalCache
        Private ReadOnly _synchronizationMessage As ISynchronizationMessage

        ''' <summary>
        ''' Raised for each unit once it is in the cache.
        ''' </summary>
        Public Event StorageUnitAdded(addedStorageUnit As ICachedStorageUnit)

        Public Sub New(localCache As ILocalCache, synchronizationMessage As ISynchronizationMessage)
            _localCache = localCache
            _synchronizationMessage = synchronizationMessage
        End Sub

        ''' <summary>
        ''' Returns the units added and the units removed. A unit that fails to download or to
        ''' leave the cache is left out and logged, and the others go on.
        ''' </summary>
        Public Function Apply(changes As ICacheChanges) As (List(Of ICachedStorageUnit), List(Of ICachedStorageUnit))
            Dim removed As New List(Of ICachedStorageUnit)
            Dim index = 0
            For Each unit In changes.UnitsToRemove
                index += 1
                ShowProgress(Messages.LibraryV2.Synchronization.Removing, index, changes.UnitsToRemove.Count, unit.Name)
                If _localCache.Delete(unit.DistantPath) Then removed.Add(unit)
            Next

            Dim added As New List(Of ICachedStorageUnit)
            index = 0
            For Each unitToAdd In changes.UnitsToAdd
                index += 1
                ShowProgress(Messages.LibraryV2.Synchronization.Adding, index, changes.UnitsToAdd.Count, unitToAdd.Key.Name)
                Dim cachedStorageUnit = _localCache.Add(unitToAdd.Key, unitToAdd.Value)
                If cachedStorageUnit Is Nothing Then
                    Log.Warning($"{unitToAdd.Key.DistantPath} could not be added to the local cache")
                    Continue For
                End If
                added.Add(cachedStorageUnit)
                RaiseEvent StorageUnitAdded(cachedStorageUnit)
            Next

            If removed.Any OrElse added.Any Then _localCache.Save()
            _synchronizationMessage.Replace(Nothing)
            Return (added, removed)
        End Function

        Private Sub ShowProgress(action As String, index As Integer, count As Integer, unitName As String)
            _synchronizationMessage.Replace(String.Format(Messages.LibraryV2.Synchronization.ProcessFile, action, index, count, unitName))
        End Sub
    End Class
End Namespace
