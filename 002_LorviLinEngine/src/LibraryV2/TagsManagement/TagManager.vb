' Edits tags on one or more cached stored items. It starts from the tags all items share and shows
' them to the user. A confirmed result becomes a pair of added and removed tag sets, which are
' applied to every item. Items are grouped by their storage unit editor, so each editor
' republishes at most once, and only when some item in its group changed. Each group's tags are
' snapshotted before updating so that a failed republish can restore them.
Imports LorviLin.Engine.LibraryV2.Storage
Imports LorviLin.Engine.LibraryV2.Publish.Edition
Imports LorviLin.Engine.LibraryV2.Storage.LocalCache
Imports LorviLin.Engine.LibraryV2.Storage.StoredContent
Imports LorviLin.Engine.LibraryV2.UI.Pane.ViewModels

Namespace LibraryV2.TagsManagement
    Friend Class TagManager
        Private ReadOnly _itemsToEdit As List(Of CachedItemToEdit)
        Private ReadOnly _tagsModelSynchronization As ITagsModelSynchronization
        Private ReadOnly _userInteraction As IUserInteraction

        Public Sub New(
            storageUnitEditor As IStorageUnitEditor,
            tagsModelSynchronization As ITagsModelSynchronization,
            userInteraction As IUserInteraction,
            cachedItem As ICache(Of IStoredItem)
        )
            ' Single-item form: wraps the item and its editor into a one-element list.
            Me.New(
                {New CachedItemToEdit(cachedItem, storageUnitEditor)}.ToList(),
                tagsModelSynchronization,
                userInteraction
            )
        End Sub

        Public Sub New(
            itemsToEdit As List(Of CachedItemToEdit),
            tagsModelSynchronization As ITagsModelSynchronization,
            userInteraction As IUserInteraction
        )
            If itemsToEdit Is Nothing Then Throw New ArgumentNullException(NameOf(itemsToEdit))
            If tagsModelSynchronization Is Nothing Then Throw New ArgumentNullException(NameOf(tagsModelSynchronization))
            If userInteraction Is Nothing Then Throw New ArgumentNullException(NameOf(userInteraction))
            _itemsToEdit = itemsToEdit
            _tagsModelSynchronization = tagsModelSynchronization
            _userInteraction = userInteraction
        End Sub

        'PUBLIC
        Public Async Function ManageTagsAsync(localCache As ILocalCache) As Task

            'BEFORE TAG MODIFICATIONS
            Dim commonTagsBefore As Tags = GetCommonTagsBefore()
            Dim tagsViewModel = _tagsModelSynchronization.CreateViewModel(commonTagsBefore)
            ' The item count is passed along so the dialog knows how many items the edit will
            ' affect.
            Dim interactionResult = _userInteraction.ShowViewAndGetInteractionResult(tagsViewModel, localCache, _itemsToEdit.Count)

            ' On cancel, no item's tags are touched and nothing is republished.
            If Not interactionResult.UserConfirmed Then Return

            'AFTER TAG MODIFICATIONS
            Dim changes = Tags.ComputeChanges(commonTagsBefore, GetCommonTagsAfter(interactionResult))

            'UPDATE TAGS AND REPUBLISH
            For Each group In _itemsToEdit.GroupBy(Function(i) i.Editor, Function(i) i.Item)
                ' Materialized once so that the snapshot, the update and the republish all work on
                ' the same items.
                Dim cachedItems = group.ToList()
                ' The snapshot must be taken before UpdateTagsIfNeeded changes the items, or the
                ' rollback would restore the new tags.
                Dim rollback = GetTagsRestorer(cachedItems)

                Dim wasChangedForGroup = UpdateTagsIfNeeded(cachedItems, changes)

                If wasChangedForGroup Then
                    Try
                        ' One republish per editor, started from the group's first item; GroupBy
                        ' never yields an empty group, so First cannot fail here.
                        Await group.Key.RepublishFullStorageUnitAsync(cachedItems.First())
                    Catch
                        ' Restores only this group's in-memory tags. Groups republished earlier in
                        ' the loop keep their changes, and the exception is rethrown.
                        rollback()
                        Throw
                    End Try
                End If
            Next

        End Function

        Private Function UpdateTagsIfNeeded(cachedItems As List(Of ICache(Of IStoredItem)), changes As (Tags As Tags, Removed As Tags)) As Boolean
            Dim hasTagsHasChanged = False

            For Each cachedItem In cachedItems
                ' The call comes before OrElse so that UpdateTags still runs for every item after
                ' one has already reported a change.
                hasTagsHasChanged = _tagsModelSynchronization.UpdateTags(cachedItem.StoredItem, changes.Tags, changes.Removed) OrElse hasTagsHasChanged
            Next

            Return hasTagsHasChanged
        End Function

        'PRIVATE
        Private Shared Function GetTagsRestorer(editorAndItems As List(Of ICache(Of IStoredItem))) As Action
            Dim oldTags = editorAndItems.Select(
                Function(item)
                    ' A new Tags built from a copy of the current tags, so the snapshot does not
                    ' share the item's Tags object.
                    Dim clone = New Tags(item.StoredItem.Tags.ToHashSet().ToArray())
                    Return (item, clone)
                End Function).ToList()
            ' Rolls back by assigning each clone back to its item.
            Return Sub() oldTags.ForEach(Sub(tuple) tuple.item.StoredItem.Tags = tuple.clone)
        End Function

        Private Shared Function GetCommonTagsAfter(interactionResult As InteractionResult) As Tags
            Dim tagsAfterChanges = interactionResult.Tags.Tags
            ' The result is rebuilt from tag names only.
            Return New Tags(tagsAfterChanges.Select(Function(tagVm) New Tag(tagVm.Name)).ToArray())
        End Function

        Private Function GetCommonTagsBefore() As Tags
            ' Intersects all items' tags, so {a,b} and {b,c} give {b}. Aggregate without a seed
            ' throws on an empty item list.
            Return _itemsToEdit.Select(Function(i) i.Item.StoredItem.Tags).Aggregate(Function(t1, t2) t1.Intersect(t2))
        End Function
    End Class
End Namespace
