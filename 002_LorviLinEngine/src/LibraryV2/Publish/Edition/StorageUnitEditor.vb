' Base for editors that change items inside a storage unit, splitting deletion into a local step
' and a deferred publish step. Subclasses supply adding, renaming, replacing, full republishing
' and the local deletion that returns the callback which publishes it. This class adds the
' same-unit check for batches, the single-item deletion flow, favorites cleanup, tag management
' and restoring the name after a failed rename. Deleting the only item of a unit deletes the whole
' unit from the library root instead of going through the subclass.
Imports LorviLin.Common.Extensions
Imports LorviLin.Common.Logging
Imports LorviLin.Engine.Tools.NinjectHelpers
Imports LorviLin.Engine.LibraryV2.LibraryFavorites.Serialization
Imports LorviLin.Engine.LibraryV2.Storage.LocalCache
Imports LorviLin.Engine.LibraryV2.Storage.StoredContent
Imports LorviLin.Engine.LibraryV2.TagsManagement
Imports LorviLin.Engine.Tools.UI.Validation.Requirements

Namespace LibraryV2.Publish.Edition

    Friend MustInherit Class StorageUnitEditor
        Implements IStorageUnitEditor

#Region "Public methods"
        ''' <summary>
        ''' The default throws NotSupportedException, so replacing through a window works only in
        ''' subclasses that override it.
        ''' </summary>
        Public Overridable Function ReplaceWithWindowAsync(
            cachedItem As ICache(Of IStoredItem),
            requirementsSequence As RequirementsSequence) As Task Implements IStorageUnitEditor.ReplaceWithWindowAsync

            Throw New NotSupportedException
        End Function

        Public Function DeleteItemsLocallyAndReturnPublishCallback(cachedItems As List(Of ICache(Of IStoredItem))) As Func(Of Task) _
            Implements IStorageUnitEditor.DeleteItemsLocallyAndReturnPublishCallback
            ' An empty list gets a callback that completes at once, with no check or logging.
            ' Otherwise items spread over several units are rejected before anything is deleted,
            ' and the caller must invoke the returned callback to publish the deletion.
            If Not cachedItems.Any Then Return Function() TaskExtensions2.CompletedTask
            Call AssertBelongToSameStorageUnit(cachedItems)

            Log.Info($"Start deleting locally {cachedItems.Count} item(s)")
            Dim publishCallback = DeleteSomeItemsLocallyAndReturnPublishCallback(cachedItems)
            Log.Info($"Successfully deleted locally {cachedItems.Count} item(s)")

            Return publishCallback
        End Function

        Private Shared Sub AssertBelongToSameStorageUnit(cachedItems As List(Of ICache(Of IStoredItem)))
            ' Counts distinct units by their default equality; for example three items from one
            ' unit and one from another give 2, which throws.
            Dim numberOfStorageUnit =
                cachedItems.Select(Function(ci) ci.CachedStorageUnit).
                    Distinct.Count

            If numberOfStorageUnit > 1 Then
                Throw New ArgumentException(
                    "All cachedItems to be deleted must be included in same storage unit")
            End If
        End Sub

        Public Async Function DeleteAsync(cachedItem As ICache(Of IStoredItem)) As Task Implements IStorageUnitEditor.DeleteAsync
            Dim cachedStorageUnit = cachedItem.CachedStorageUnit
            ' With a single item left, favorites are cleared first and the whole unit is deleted
            ' by its distant path; otherwise only this item goes through the subclass deletion.
            If cachedStorageUnit.CachedItems.Count = 1 Then
                NinjectKernel.Get(Of IFavoritesRepository).RemoveFromFavorites(cachedItem)

                Await cachedStorageUnit.LibraryRoot.
                    DeleteStorageUnitsAsync(New Common.Helpers.StructuredPath() {cachedStorageUnit.DistantPath})
            Else
                Await DeleteOneItemAsync(cachedItem)
            End If
        End Function

        Public Async Function ManageTagsAsync(cachedItem As ICache(Of IStoredItem)) As Task Implements IStorageUnitEditor.ManageTagsAsync

            Dim tagManager As New TagManager(Me, New TagsModelSynchronization(), New UserInteraction(), cachedItem)
            Await tagManager.ManageTagsAsync(NinjectKernel.Get(Of ILocalCache))
        End Function

#End Region

#Region "Private methods"
        ''' <summary>
        ''' Remembers the current name, and if the subclass rename throws, puts it back on the
        ''' stored item before rethrowing with the original stack.
        ''' </summary>
        Public Async Function SafeRenameAsync(cachedItem As ICache(Of IStoredItem), newName As String) As Task Implements IStorageUnitEditor.RenameAsync
            Dim previousName As String = cachedItem.StoredItem.NameEvenIfEmpty
            Try
                Await RenameAsync(cachedItem, newName)
            Catch ex As Exception
                cachedItem.StoredItem.Name = previousName
                Throw
            End Try
        End Function

        Private Async Function DeleteOneItemAsync(cachedItem As ICache(Of IStoredItem)) As Task
            Log.Info("Start deleting one item")
            Dim publishCallback =
                DeleteSomeItemsLocallyAndReturnPublishCallback(New List(Of ICache(Of IStoredItem)) From {cachedItem})
            ' Unlike the batch method, which hands the callback to its caller, this awaits it at
            ' once; favorites are removed only after publishing succeeds, so a failed publish
            ' leaves the favorite in place.
            Await publishCallback.Invoke

            NinjectKernel.Get(Of IFavoritesRepository).RemoveFromFavorites(cachedItem)
            Log.Info("Successfully deleted one item")
        End Function

#End Region

        Public MustOverride Function AddAsync(cachedStorageUnit As ICachedStorageUnit) As Task(Of IStoredItem) _
            Implements IStorageUnitEditor.AddAsync
        Protected MustOverride Function RenameAsync(cachedItem As ICache(Of IStoredItem), newName As String) As Task
        Public MustOverride Function ReplaceAsync(cachedItem As ICache(Of IStoredItem)) As Task _
            Implements IStorageUnitEditor.ReplaceAsync

        ''' <summary>
        ''' Publishes the storage unit again with all of its items, as they are now.
        ''' </summary>
        Protected MustOverride Function RepublishFullStorageUnitAsync(cachedItem As ICache(Of IStoredItem)) As Task _
            Implements IStorageUnitEditor.RepublishFullStorageUnitAsync

        ''' <summary>
        ''' Must delete the given items locally and return the work that publishes that change; it
        ''' is called only with one item or after the same-unit check.
        ''' </summary>
        Protected MustOverride Function DeleteSomeItemsLocallyAndReturnPublishCallback(cachedItems As List(Of ICache(Of IStoredItem))) _
            As Func(Of Task)
    End Class
End Namespace
