' WordEditor holds one WordPublisher and, on a rename or a full republish, rebuilds the cached
' unit's Word content and publishes it with all its stored items. EditableDocument keeps an open
' Word document and its stored-item list in step. An added range is pasted at the end, bookmarked
' and listed. A deleted range loses both its bookmarked text and its list entry.
#Region "Imports"

Imports DocumentFormat.OpenXml.Wordprocessing
Imports LorviLin.Common
Imports LorviLin.Engine.LibraryV2.Storage.Formulas
Imports LorviLin.Common.Extensions

#End Region '###

Namespace LibraryV2.Publish.WordPublisher

    Friend MustInherit Class WordEditor
        Inherits Edition.StorageUnitEditor
        ''' <summary>
        ''' Built once in the constructor from the editor's name and directory, and used for every
        ''' publish below and in subclasses.
        ''' </summary>
        Protected ReadOnly WordPublisher As WordPublisher

        Protected Sub New(storageUnitName As String, directoryPath As Common.Helpers.StructuredPath)
            MyBase.New()
            Me.WordPublisher = New WordPublisher(storageUnitName, directoryPath)
        End Sub

        ''' <summary>
        ''' Does nothing by default, so a subclass that does not override it accepts any new name.
        ''' </summary>
        Protected Overridable Sub ThrowIfInvalidName(newName As String)

        End Sub

        Protected Overrides Async Function RenameAsync(cachedItem As Storage.LocalCache.ICache(Of Storage.StoredContent.IStoredItem), newName As String) As Task
            ' An unchanged name returns before validation, and nothing is republished.
            If newName = cachedItem.StoredItem.NameEvenIfEmpty Then Return
            ThrowIfInvalidName(newName)
            Dim cachedStorageUnit As Storage.LocalCache.ICachedStorageUnit = cachedItem.CachedStorageUnit
            Dim storedItems = cachedStorageUnit.GetStoredItems()
            Dim docContent = New Documents.WordContent(cachedStorageUnit)
            ' The name is set only after validation passes, just before publishing.
            cachedItem.StoredItem.Name = newName
            Await Me.WordPublisher.PublishAsync(docContent, storedItems, Nothing)
        End Function

        ''' <summary>
        ''' Same steps as a rename, without the name change.
        ''' </summary>
        Protected Overrides Async Function RepublishFullStorageUnitAsync(cachedItem As Storage.LocalCache.ICache(Of Storage.StoredContent.IStoredItem)) As Task
            Dim cachedStorageUnit As Storage.LocalCache.ICachedStorageUnit = cachedItem.CachedStorageUnit
            Dim storedItems = cachedStorageUnit.GetStoredItems()
            Dim docContent = New Documents.WordContent(cachedStorageUnit)
            Await Me.WordPublisher.PublishAsync(docContent, storedItems, Nothing)
        End Function

    End Class

    Partial Public Class EditableDocument

        ''' <summary>
        ''' Shared by all instances; it builds stored ranges from selections.
        ''' </summary>
        Private Shared ReadOnly StoredRangeFactory As New Storage.Word.Range.StoredRangeFactory(New Publish.Thumbnail.ThumbnailCreator())

#Region "Properties"

        Public ReadOnly Property StoredItems As List(Of Storage.StoredContent.IStoredItem)

        Public ReadOnly Property Document As Microsoft.Office.Interop.Word.Document

#End Region '###

#Region "Constructors"

        Public Sub New(document As Microsoft.Office.Interop.Word.Document,
                       storedItems As List(Of Storage.StoredContent.IStoredItem))

            _Document = document
            _StoredItems = storedItems
        End Sub

#End Region '###

#Region "Methods"

        Private Shared Function CopyPasteSelectedRange(targetDocument As Microsoft.Office.Interop.Word.Document,
                                                       selection As Microsoft.Office.Interop.Word.Selection) As Microsoft.Office.Interop.Word.Range
            selection.Copy()
            ' A paragraph is appended so the paste lands in the new last paragraph instead of over
            ' existing text; that range is returned for bookmarking.
            targetDocument.Range.InsertParagraphAfter()
            Dim correctParagraph = targetDocument.Paragraphs(targetDocument.Paragraphs.Count).Range
            correctParagraph.Paste()
            Return correctParagraph
        End Function

        Public Async Function AddSelectedRangeAsync(selection As Microsoft.Office.Interop.Word.Selection) As Task(Of Storage.Word.Document.IStoredRange)
            Dim correctParagraph = Await Tools.WindowsAPI.ClipboardAPI.ClipboardWrapper.CopyPasteFunctionAsync(Of Microsoft.Office.Interop.Word.Range)(Function() CopyPasteSelectedRange(Document, selection))
            Dim storedRange = StoredRangeFactory.Build(selection)
            ' The range is built from the source selection, but its bookmark covers the pasted
            ' copy here, which DeleteRange later finds by name.
            Document.Bookmarks.Add(storedRange.BookmarkName, correctParagraph)
            StoredItems.Add(storedRange)
            Return storedRange
        End Function

        ''' <summary>
        ''' Deletes the range's bookmarked content from the document and drops the range from
        ''' StoredItems.
        ''' </summary>
        Public Sub DeleteRange(storedRange As Storage.StoredContent.IStoredItem)
            ' DirectCast throws if the item is not an IStoredRange. A missing bookmark is skipped
            ' and the list entry is still removed. Every entry with that Id is dropped.
            Dim bookmarkName = DirectCast(storedRange, Storage.Word.Document.IStoredRange).BookmarkName
            If Document.Bookmarks.Exists(bookmarkName) Then
                Document.Bookmarks(bookmarkName).Range.Delete()
            End If
            StoredItems.RemoveAll(Function(item) item.Id = storedRange.Id)
        End Sub

        Public Async Function ReplaceRangeAsync(selection As Microsoft.Office.Interop.Word.Selection, oldStoredRange As Storage.Word.Document.IStoredRange) As Task
            ' Captured first because DeleteRange removes the old item from StoredItems.
            Dim id = oldStoredRange.Id
            Dim name = oldStoredRange.NameEvenIfEmpty
            Dim tags = oldStoredRange.Tags

            DeleteRange(oldStoredRange)
            Dim newRange = Await AddSelectedRangeAsync(selection)

            ' The new range keeps its factory-made bookmark name but takes the old Id, name and
            ' tags. It is the same object added to StoredItems, so the list entry changes too.
            newRange.Id = id
            newRange.Name = name
            newRange.Tags = tags
        End Function

#End Region '###
    End Class

End Namespace
