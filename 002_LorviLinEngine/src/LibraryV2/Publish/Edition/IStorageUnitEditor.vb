' Edits library storage units asynchronously: adds a cached unit and returns its stored item, or
' renames, deletes, replaces, retags or republishes a cached item, with a windowed replace driven
' by a requirements sequence.
Imports LorviLin.Engine.Tools.UI.Validation.Requirements
Imports LorviLin.Engine.LibraryV2.Storage.LocalCache
Imports LorviLin.Engine.LibraryV2.Storage.StoredContent

Namespace LibraryV2.Publish.Edition
	Public Interface IStorageUnitEditor
		Function AddAsync(cachedStorageUnit As ICachedStorageUnit) As Task(Of IStoredItem)
		Function RenameAsync(cachedItem As ICache(Of IStoredItem), newName As String) As Task
		Function DeleteAsync(cachedItem As ICache(Of IStoredItem)) As Task
		Function ReplaceAsync(cachedItem As ICache(Of IStoredItem)) As Task
		Function ManageTagsAsync(cachedItem As ICache(Of IStoredItem)) As Task
		Function RepublishFullStorageUnitAsync(cachedItem As ICache(Of IStoredItem)) As Task
        ''' <summary>
        ''' Returns a Func(Of Task) rather than a Task, so the returned work starts only when the
        ''' caller invokes it.
        ''' </summary>
        Function DeleteItemsLocallyAndReturnPublishCallback(cachedItems As List(Of ICache(Of IStoredItem))) As Func(Of Task)
        Function ReplaceWithWindowAsync(cachedItem As ICache(Of IStoredItem), requirementsSequence As RequirementsSequence) As Task
    End Interface
End Namespace
