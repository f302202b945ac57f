' Pairs a cached stored item with the storage unit editor used to change it, so tag-editing code
' can pass both around as one object.
Imports LorviLin.Engine.LibraryV2.Publish.Edition
Imports LorviLin.Engine.LibraryV2.Storage.LocalCache

Namespace LibraryV2.TagsManagement
    Friend Class CachedItemToEdit
        Public ReadOnly Property Item As ICache(Of Storage.StoredContent.IStoredItem)
        Public ReadOnly Property Editor As IStorageUnitEditor

        Public Sub New(cachedItem As ICache(Of Storage.StoredContent.IStoredItem), storageUnitEditor As IStorageUnitEditor)
            Item = cachedItem
            Editor = storageUnitEditor
        End Sub
    End Class
End Namespace
