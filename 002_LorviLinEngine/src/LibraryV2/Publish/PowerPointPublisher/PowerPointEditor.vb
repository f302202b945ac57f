Imports LorviLin.Common.Helpers
Imports LorviLin.Common.Logging
Imports LorviLin.Engine.LibraryV2.Publish.Documents
Imports LorviLin.Engine.LibraryV2.Publish.Edition
Imports LorviLin.Engine.LibraryV2.Storage.LocalCache
Imports LorviLin.Engine.LibraryV2.Storage.StoredContent
Imports LorviLin.Engine.Tools.TemporaryDocument

Namespace LibraryV2.Publish.PowerPointPublisher
    ''' <summary>
    ''' Base for editors of a library presentation. Every change is made on a temporary copy of the
    ''' cached content file, which is then republished with the updated item list.
    ''' </summary>
    Friend MustInherit Class PowerPointEditor(Of T As IStoredItem)
        Inherits StorageUnitEditor

        ''' <summary>
        ''' The most items one library presentation may hold.
        ''' </summary>
        Protected Const MaxNumberOfItems As Integer = 300

        Protected ReadOnly Publisher As PowerPointPublisher

        ''' <summary>
        ''' fileName is the storage unit's file name with its extension, which is dropped.
        ''' </summary>
        Protected Sub New(fileName As String, publishFolderPath As StructuredPath)
            Publisher = New PowerPointPublisher(IO.Path.GetFileNameWithoutExtension(fileName), publishFolderPath)
        End Sub

        Protected MustOverride Sub DeleteFromPresentation(storedItem As IStoredItem, presentation As MsPowerPoint.Presentation)
        Protected MustOverride Sub RenameInPresentation(storedItem As T, presentation As MsPowerPoint.Presentation, newName As String)
        Public MustOverride Overloads Function ReplaceAsync(cachedItem As ICache(Of T)) As Task

        Public Overrides Function ReplaceAsync(cachedItem As ICache(Of IStoredItem)) As Task
            Return ReplaceAsync(DirectCast(cachedItem, ICache(Of T)))
        End Function

        Protected Overrides Async Function RenameAsync(cachedItem As ICache(Of IStoredItem), newName As String) As Task
            If newName = cachedItem.StoredItem.NameEvenIfEmpty Then Return
            Log.Info("Started")
            Dim cachedStorageUnit = cachedItem.CachedStorageUnit
            Using temporaryDocument = TemporaryPresentation.FromCopyOf(cachedStorageUnit.GetContentFile)
                RenameInPresentation(DirectCast(cachedItem.StoredItem, T), temporaryDocument.Presentation, newName)
                cachedItem.StoredItem.Name = newName
                Await Publisher.PublishAsync(New PowerPointContent(temporaryDocument.Presentation), cachedStorageUnit.GetStoredItems, Nothing)
            End Using
            Log.Info("Success")
        End Function

        ''' <summary>
        ''' The items are deleted from a copy of the content file now; the returned callback
        ''' publishes that content with the remaining items.
        ''' </summary>
        Protected Overrides Function DeleteSomeItemsLocallyAndReturnPublishCallback(cachedItems As List(Of ICache(Of IStoredItem))) As Func(Of Task)
            Dim cachedStorageUnit = cachedItems.First.CachedStorageUnit
            Dim deletedIds = cachedItems.Select(Function(ci) ci.StoredItem.Id).ToList
            Dim remainingItems = cachedStorageUnit.GetStoredItems.Where(Function(item) Not deletedIds.Contains(item.Id)).ToList
            Dim content As PowerPointContent
            Using temporaryDocument = TemporaryPresentation.FromCopyOf(cachedStorageUnit.GetContentFile)
                For Each cachedItem In cachedItems
                    DeleteFromPresentation(cachedItem.StoredItem, temporaryDocument.Presentation)
                Next
                content = New PowerPointContent(temporaryDocument.Presentation)
            End Using
            Return Function() Publisher.PublishAsync(content, remainingItems, Nothing)
        End Function

        Protected Overrides Async Function RepublishFullStorageUnitAsync(cachedItem As ICache(Of IStoredItem)) As Task
            Dim cachedStorageUnit = cachedItem.CachedStorageUnit
            Await Publisher.PublishAsync(New PowerPointContent(cachedStorageUnit), cachedStorageUnit.GetStoredItems, Nothing)
        End Function
    End Class
End Namespace
