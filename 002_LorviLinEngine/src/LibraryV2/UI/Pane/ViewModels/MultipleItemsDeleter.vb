' Deletes a selection of library items in one pass. Storage units whose cached items are all
' selected are removed whole through the library root. The remaining items are deleted locally,
' one editor per storage unit, and then published through returned callbacks. A node near the
' deleted content is recorded for selection before anything is deleted, and a delete statistic is
' sent for every item at the end.
Imports LorviLin.Common.Helpers
Imports LorviLin.Common.Logging
Imports LorviLin.Engine.LibraryV2.LibraryRoots
Imports LorviLin.Engine.LibraryV2.Publish.Edition
Imports LorviLin.Engine.LibraryV2.Storage.LocalCache
Imports LorviLin.Engine.LibraryV2.Storage.StoredContent

Namespace LibraryV2.UI.Pane.ViewModels

    Public Class MultipleItemsDeleter

        Private Shared Function GetCachedStorageUnitsToDelete(items As List(Of ItemViewModel)) As List(Of ICachedStorageUnit)
            ' A unit qualifies only when the count of selected items grouped under it equals its
            ' CachedItems count; for example, 3 selected out of 3 qualifies, while 2 out of 3
            ' leaves those items for local deletion.
            Return items.GroupBy(Function(i) i.CachedItem.CachedStorageUnit) _
                .Where(Function(g) g.Key.CachedItems.Count = g.Count()) _
                .Select(Function(g) g.Key).ToList()
        End Function

        Private Shared Function DeleteItemsLocallyAndReturnPublishCallbacks(itemsToDelete As List(Of ItemViewModel)) As IEnumerable(Of Func(Of Task))
            If Not itemsToDelete.Any() Then
                ' An empty selection yields no callbacks, so the publish loop does nothing.
                Return {}
            End If

            Dim editorsWithCachedItems = GetEditorsWithCachedItems(itemsToDelete)

            ' ToList runs each editor's local deletion here, before the storage units are deleted,
            ' instead of lazily when the callbacks are enumerated.
            Return editorsWithCachedItems.Select(Function(e) e.Item1.DeleteItemsLocallyAndReturnPublishCallback(e.Item2)).ToList()
        End Function

        Private Shared Sub RecordNodeToBeSelectedAfterMultipleDeletion(storageUnitsToDelete As List(Of ICachedStorageUnit), itemsToDeleteLocally As List(Of ItemViewModel))
            If storageUnitsToDelete.Any() Then
                ' Whole-unit deletion takes priority, and the parent folder of the first unit is
                ' chosen because the unit itself will disappear.
                LastPublishAction.RecordNodeToBeSelectedAfterAction(storageUnitsToDelete.First().ParentFolderPath, True)
                Return
            End If

            If itemsToDeleteLocally.Any() Then
                Dim pathOfNodeCloseToDeletedItems As StructuredPath
                ' Otherwise the first item's storage unit path is recorded, since that unit
                ' survives a partial deletion.
                pathOfNodeCloseToDeletedItems = itemsToDeleteLocally.First().CachedItem.CachedStorageUnit.DistantPath
                LastPublishAction.RecordNodeToBeSelectedAfterAction(pathOfNodeCloseToDeletedItems, True)
            End If
        End Sub

        ''' <summary>
        ''' Group items selected by storage unit, and return 
        ''' editorsAndCachedItems: for each storage unit, 1 editor attached to the storage unit of the group and a list of all items in the group
        ''' </summary>
        Private Shared Function GetEditorsWithCachedItems(itemsToDelete As IEnumerable(Of ItemViewModel)) As IList(Of (IStorageUnitEditor, List(Of ICache(Of IStoredItem))))
            ' One editor is created per group from the group's first item, and all of that group's
            ' cached items go to it.
            Return itemsToDelete.GroupBy(Function(item) item.CachedItem.CachedStorageUnit,
                    Function(storageUnit, items) (items.First().CreateEditor(), items.Select(Function(i) i.CachedItem).ToList())) _
                .ToList()
        End Function

        Public Shared Async Function DeleteMultipleItemsAsync(items As List(Of ItemViewModel)) As Task

            Log.Info("Start deleting multiple items")

            Dim storageUnitsToDelete As List(Of ICachedStorageUnit) = GetCachedStorageUnitsToDelete(items)
            ' Items in units being deleted whole are excluded, so they are not also deleted
            ' through an editor.
            Dim itemsToDeleteLocally As List(Of ItemViewModel) = items.Where(Function(i) Not storageUnitsToDelete.Contains(i.CachedItem.CachedStorageUnit)).ToList()

            RecordNodeToBeSelectedAfterMultipleDeletion(storageUnitsToDelete, itemsToDeleteLocally)

            Dim publishCallbacks As IEnumerable(Of Func(Of Task)) = DeleteItemsLocallyAndReturnPublishCallbacks(itemsToDeleteLocally)

            ' The root of the first unit is used for all of them; with no units to delete it is
            ' Nothing and the folder deletion is skipped.
            Dim libraryRoot As ILibraryRoot = storageUnitsToDelete.FirstOrDefault?.LibraryRoot

            Dim pathOfFolders As List(Of StructuredPath) = storageUnitsToDelete.Select(Function(c) c.DistantPath).ToList()

            Log.Info($"Deleting {pathOfFolders.Count} storageUnit(s)")
            If libraryRoot IsNot Nothing Then
                Await libraryRoot.DeleteStorageUnitsAsync(pathOfFolders)
            End If

            Log.Info($"Publishing {publishCallbacks.Count} modified storageUnit(s)")
            ' Callbacks are awaited one after another, so the publishes run sequentially.
            For Each publishCallback In publishCallbacks
                Await publishCallback()
            Next

            For Each i In items
                i.SendDeleteStat()
            Next
        End Function

    End Class

End Namespace
