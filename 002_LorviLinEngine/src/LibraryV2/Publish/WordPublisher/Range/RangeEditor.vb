' Edits ranges of a cached Word storage unit by working on a temporary copy of its content file
' and then republishing through WordPublisher. Deletion edits the copy straight away but returns a
' callback that defers publishing to the caller. Adding and replacing both read the active
' window's selection before opening the copy, because opening it can change that selection. If the
' selected text differs afterwards, they reselect the original range before using the selection.
#Region " Imports "

Imports System.Threading.Tasks
Imports Microsoft.Office.Interop
Imports LorviLin.Engine.LibraryV2.Publish.Documents
Imports LorviLin.Engine.LibraryV2.Storage.DistantUnits
Imports LorviLin.Engine.LibraryV2.Storage.LocalCache
Imports LorviLin.Engine.LibraryV2.Storage.StoredContent
Imports LorviLin.Engine.LibraryV2.Storage.Word.Document
Imports LorviLin.Engine.Tools.TemporaryDocument

#End Region

Namespace LibraryV2.Publish.WordPublisher.Range
    Friend Class RangeEditor
        Inherits WordEditor

#Region " Methods "

        Sub New(storageUnitName As String, directoryPath As Common.Helpers.StructuredPath)
            MyBase.New(storageUnitName, directoryPath)
        End Sub

        ''' <summary>
        ''' Reads the storage unit from the first cached item only, so the list must be non-empty
        ''' (First throws otherwise) and every item is treated as belonging to that unit.
        ''' </summary>
        Protected Overrides Function DeleteSomeItemsLocallyAndReturnPublishCallback(cachedItems As List(Of ICache(Of IStoredItem))) As Func(Of Task)
            Dim localStorageUnit As ICachedStorageUnit = cachedItems.First().CachedStorageUnit

            Dim tmpEditableDocument As EditableDocument
            Dim documentContent As WordContent
            Dim storedItems As List(Of IStoredItem)
            ' The document content and updated stored items are copied into locals inside this
            ' block so the returned callback never touches the temporary copy after it is
            ' disposed.
            Using temporaryWordCopy As New TemporaryDocumentCopy(localStorageUnit.GetContentFile)
                Dim wordDoc = temporaryWordCopy.OpenFile(False)
                tmpEditableDocument = New EditableDocument(wordDoc, localStorageUnit.GetStoredItems)

                ' Every requested item is removed from the same open copy before its content is
                ' captured, so the published document reflects all deletions at once.
                For Each cachedStoredItem In cachedItems
                    tmpEditableDocument.DeleteRange(cachedStoredItem.StoredItem)
                Next

                documentContent = Global.LorviLin.Engine.LibraryV2.Publish.WordPublisher.WordPublisher.GetDocument(tmpEditableDocument.Document)
                storedItems = tmpEditableDocument.StoredItems
            End Using

            ' Nothing is published until the caller invokes this callback, which lets local
            ' deletion and publishing happen at different times.
            Return Function()
                       Return WordPublisher.PublishAsync(documentContent, storedItems, Nothing)
                   End Function
        End Function

        Public Overrides Async Function AddAsync(cachedStorageUnit As ICachedStorageUnit) As Task(Of IStoredItem)
            Dim wordWindow As MsWord.Window = Engine.Word.Application.ActiveWindow
            Dim selection As MsWord.Selection = wordWindow.Selection
            Dim initialText As String = selection.Text
            Dim initialRange As MsWord.Range = selection.Range

            ' Remembering the text and range first means a selection moved by opening the copy can
            ' be put back.
            Using temporaryWordCopy As New TemporaryDocumentCopy(cachedStorageUnit.GetContentFile)

                temporaryWordCopy.OpenFile(False)
                Dim finalText As String = selection.Text

                ' Only a change in selected text triggers the reselect, so the add works on what
                ' the user had selected rather than on the temporary document.
                If finalText <> initialText Then initialRange.Select()
                Dim editedDocument = New EditableDocument(temporaryWordCopy.Document, cachedStorageUnit.GetStoredItems)
                Dim storedRange As IStoredRange = Await editedDocument.AddSelectedRangeAsync(selection)
                ' Publishing is awaited inside the Using block so the temporary copy stays open
                ' until publishing finishes; returning afterwards disposes it.
                Await WordPublisher.PublishAsync(editedDocument, Nothing)

                Return storedRange

            End Using

        End Function

        Public Overrides Async Function ReplaceAsync(cachedItem As ICache(Of IStoredItem)) As Task
            Dim wordWindow As MsWord.Window = Engine.Word.Application.ActiveWindow
            Dim selection As MsWord.Selection = wordWindow.Selection
            Dim initialText As String = selection.Text
            Dim initialRange As MsWord.Range = selection.Range

            Using temporaryWordCopy As New TemporaryDocumentCopy(cachedItem.CachedStorageUnit.GetContentFile)

                temporaryWordCopy.OpenFile(False)
                Dim finalText As String = selection.Text

                ' Same selection restore as in AddAsync, so the replacement content comes from the
                ' user's original selection.
                If finalText <> initialText Then initialRange.Select()
                Dim editedDocument = New EditableDocument(temporaryWordCopy.Document, cachedItem.CachedStorageUnit.GetStoredItems)
                ' The cached item's existing range is overwritten with the current selection in
                ' the copy, then the whole edited document is republished.
                Await editedDocument.ReplaceRangeAsync(selection, cachedItem.StoredItem)
                Await WordPublisher.PublishAsync(editedDocument, Nothing)

            End Using

        End Function

#End Region

    End Class

End Namespace
