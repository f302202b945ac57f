' Republishes a storage unit's content through Excel whenever an item is renamed or the whole unit
' needs publishing again. Both paths read the cached storage unit from the item and collect its
' stored items. They wrap the unit in ExcelContent and pass these to the subclass's PublishAsync
' with a name. Rename skips identical names, lets subclasses reject the name, and assigns it
' before publishing.
Imports LorviLin.Common
Imports LorviLin.Common.Helpers
Imports LorviLin.Common.Logging
Imports LorviLin.Engine.LibraryV2.Publish.Documents
Imports LorviLin.Engine.LibraryV2.Publish.Edition
Imports LorviLin.Engine.LibraryV2.Storage.LocalCache
Imports LorviLin.Engine.LibraryV2.Storage.StoredContent

Namespace LibraryV2.Publish.ExcelPublisher
<CodeAnalysis.SuppressMessage("Warnings", "1001:SuppressMessageWithoutReason",
                              Justification:="Unused and ported for future usage")>
Friend MustInherit Class ExcelEditor
    Inherits StorageUnitEditor
    ''' <summary>
    ''' Created once per editor from the constructor's storage unit name and directory path, and
    ''' available to subclasses.
    ''' </summary>
    Protected ReadOnly ExcelPublisher As ExcelPublisher

    Protected Sub New(ByVal storageUnitName As String, ByVal directoryPath As StructuredPath)
        ExcelPublisher = New ExcelPublisher(storageUnitName, directoryPath)
    End Sub

    ''' <summary>
    ''' Rename passes the new name here, while a full republish passes the item's current name.
    ''' </summary>
    Protected MustOverride Function PublishAsync(ByVal content As PublishableContent,
                                                 ByVal storedItems As List(Of IStoredItem),
                                                 ByVal newName As String) As Task

    ''' <summary>
    ''' Runs before any state changes in RenameAsync, so an override that throws leaves the item's
    ''' name as it was.
    ''' </summary>
    Protected Overridable Sub ThrowIfInvalidName(ByVal newName As String)
        'Do nothing by default. Can be overriden to handle specific cases
    End Sub

    ''' <exception cref="InvalidOperationException">If the name is invalid for the editor's type</exception>
    Protected Overrides Async Function RenameAsync(ByVal cachedItem As ICache(Of IStoredItem), ByVal newName As String) As Task
        Log.Info("Started")

        ' Returning here skips validation, the name assignment and publishing entirely.
        If newName = cachedItem.StoredItem.NameEvenIfEmpty Then
            'Renaming with the same name has to be handled
            Exit Function
        End If

        ThrowIfInvalidName(newName)

        ' Assigned before the content is gathered and published, and nothing restores it if
        ' PublishAsync throws.
        cachedItem.StoredItem.Name = newName
        Dim cachedStorageUnit As ICachedStorageUnit = cachedItem.CachedStorageUnit
        Dim storedItems As List(Of IStoredItem) = cachedStorageUnit.GetStoredItems
        Dim publishableContent = New ExcelContent(cachedStorageUnit)
        Await PublishAsync(publishableContent, storedItems, newName)

        Log.Info("Success")
    End Function

    ''' <summary>
    ''' Follows the same gather-and-publish steps as rename, with no validation or name change, and
    ''' uses the item's existing name.
    ''' </summary>
    Protected Overrides Async Function RepublishFullStorageUnitAsync(ByVal cachedItem As ICache(Of IStoredItem)) As Task
        Dim cachedStorageUnit As ICachedStorageUnit = cachedItem.CachedStorageUnit
        Dim storedItems As List(Of IStoredItem) = cachedStorageUnit.GetStoredItems
        Dim publishableContent = New ExcelContent(cachedStorageUnit)
        Await PublishAsync(publishableContent, storedItems, cachedItem.StoredItem.NameEvenIfEmpty)
    End Function
End Class
End Namespace
