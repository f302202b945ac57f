' Shows a tags view for a given number of items, with access to the local cache, and returns the
' user's InteractionResult.
Imports LorviLin.Engine.LibraryV2.Storage.LocalCache
Imports LorviLin.Engine.LibraryV2.UI.Pane.ViewModels

Namespace LibraryV2.TagsManagement
    Friend Interface IUserInteraction
        Function ShowViewAndGetInteractionResult(tagsViewModel As ITagsViewModel,
                                                 localCache As ILocalCache,
                                                 numberOfItemsToUpdate As Integer) As InteractionResult
    End Interface
End Namespace
