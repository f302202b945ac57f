Imports LorviLin.Common.Helpers
Imports LorviLin.Common.Logging
Imports LorviLin.Engine.LibraryV2.Publish.Documents
Imports LorviLin.Engine.LibraryV2.Publish.Thumbnail
Imports LorviLin.Engine.LibraryV2.Storage.Excel.SheetDeck
Imports LorviLin.Engine.LibraryV2.Storage.LocalCache
Imports LorviLin.Engine.LibraryV2.Storage.StoredContent
Imports LorviLin.Engine.Tools.TemporaryDocument

Namespace LibraryV2.Publish.ExcelPublisher.Sheet
    ''' <summary>
    ''' Edits a library workbook of sheet decks: each change is made on a copy of the cached
    ''' workbook, whose sheets and stored decks are then republished together.
    ''' </summary>
    Friend Class SheetDeckEditor
        Inherits ExcelEditor

        Private ReadOnly _addSheetsIndividually As Boolean

        ''' <summary>
        ''' With addSheetsIndividually, each added sheet becomes a deck of its own.
        ''' </summary>
        Public Sub New(storageUnitName As String, directoryPath As StructuredPath, addSheetsIndividually As Boolean)
            MyBase.New(storageUnitName, directoryPath)
            _addSheetsIndividually = addSheetsIndividually
        End Sub

        ''' <summary>
        ''' The selected sheets go after the last sheet of the library workbook. Nothing when no
        ''' sheet is selected; otherwise the last deck added.
        ''' </summary>
        Public Overrides Async Function AddAsync(cachedStorageUnit As ICachedStorageUnit) As Task(Of IStoredItem)
            Dim sheetsToAdd = SelectionManager.GetSheetsToPublishOrNothing()
            If sheetsToAdd Is Nothing Then Return Nothing
            Log.Info("Started")
            Dim storedItems = cachedStorageUnit.GetStoredItems()
            Using temporaryWorkbook As New TemporaryWorkbookCopy(cachedStorageUnit.GetContentFile)
                Dim workbook = temporaryWorkbook.OpenInReadOnly
                Dim firstSheetIndex = workbook.Sheets.Count + 1
                WorkbookHelper.AddSheetsToWorkbook(workbook, sheetsToAdd, workbook.Sheets.Count)
                Dim factory As New StoredSheetDeckFactory(New ThumbnailCreator)
                If _addSheetsIndividually Then
                    storedItems.AddRange(factory.BuildIndividually(sheetsToAdd, firstSheetIndex))
                Else
                    storedItems.Add(factory.Build(sheetsToAdd, WorkbookHelper.GetActiveSheetName(), firstSheetIndex))
                End If
                Await PublishAsync(ExcelPublisher.GetDocument(workbook), storedItems, cachedStorageUnit.NameWithoutExtension)
            End Using
            Log.Info("Success")
            Return storedItems.Last
        End Function

        ''' <summary>
        ''' The selected sheets take the place of the deck's sheets, and the new deck keeps its name,
        ''' id and tags.
        ''' </summary>
        Public Overrides Async Function ReplaceAsync(cachedItem As ICache(Of IStoredItem)) As Task
            Dim sheetsToAdd = SelectionManager.GetSheetsToPublishOrNothing()
            If sheetsToAdd Is Nothing Then Return
            Log.Info("Started")
            Dim controller As New WorkbookEditionController(cachedItem, sheetsToAdd)
            Dim cachedStorageUnit = cachedItem.CachedStorageUnit
            Dim storedItems = cachedStorageUnit.GetStoredItems()
            Using temporaryWorkbook As New TemporaryWorkbookCopy(cachedStorageUnit.GetContentFile)
                Dim workbook = temporaryWorkbook.OpenInReadOnly
                ' The new sheets are copied while the old ones still hold their places.
                controller.AddToWorkbook(workbook)
                controller.RemoveFromWorkbook(workbook)
                controller.RemoveFromMetadata(storedItems)
                controller.ShiftIndexes(storedItems)
                controller.AddToMetadata(storedItems, cachedItem.StoredItem.NameEvenIfEmpty, cachedItem.StoredItem.Id, cachedItem.StoredItem.Tags)
                Await PublishAsync(ExcelPublisher.GetDocument(workbook), storedItems, cachedStorageUnit.NameWithoutExtension)
            End Using
            Log.Info("Success")
        End Function

        ''' <summary>
        ''' The decks' sheets leave a copy of the workbook now; the returned callback publishes it.
        ''' </summary>
        Protected Overrides Function DeleteSomeItemsLocallyAndReturnPublishCallback(cachedItems As List(Of ICache(Of IStoredItem))) As Func(Of Task)
            Dim cachedStorageUnit = cachedItems.First.CachedStorageUnit
            Dim storedItems = cachedStorageUnit.GetStoredItems()
            Dim content As PublishableContent
            Using temporaryWorkbook As New TemporaryWorkbookCopy(cachedStorageUnit.GetContentFile)
                Dim workbook = temporaryWorkbook.OpenInReadOnly
                ' The last decks go first, so the sheet indexes of the others still hold.
                For Each cachedItem In cachedItems.OrderByDescending(Function(item) DirectCast(item.StoredItem, IStoredSheetDeck).SubItems.First.SheetIndex)
                    Dim controller As New WorkbookEditionController(cachedItem, Nothing)
                    controller.RemoveFromWorkbook(workbook)
                    controller.RemoveFromMetadata(storedItems)
                    controller.ShiftIndexes(storedItems)
                Next
                content = ExcelPublisher.GetDocument(workbook)
            End Using
            Return Function() PublishAsync(content, storedItems, cachedStorageUnit.NameWithoutExtension)
        End Function

        Protected Overrides Function PublishAsync(content As PublishableContent, storedItems As List(Of IStoredItem), newName As String) As Task
            Return ExcelPublisher.PublishAsync(content, storedItems, newName)
        End Function
    End Class
End Namespace
