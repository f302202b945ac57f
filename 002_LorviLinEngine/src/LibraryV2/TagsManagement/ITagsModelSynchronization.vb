' Builds a tags view model from tags, and applies added and removed tags to a stored item with a
' Boolean result.
Imports LorviLin.Engine.LibraryV2.Storage.StoredContent
Imports LorviLin.Engine.LibraryV2.UI.Pane.ViewModels

Namespace LibraryV2.TagsManagement
    Friend Interface ITagsModelSynchronization
        Function CreateViewModel(tags As Tags) As ITagsViewModel
        Function UpdateTags(storedItem As IStoredItem, tagsAdded As Tags, tagsRemoved As Tags) As Boolean
    End Interface
End Namespace
