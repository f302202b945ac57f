' Replaces one stored sheet deck in an Excel workbook with a new set of sheets, and keeps the
' library's stored metadata in step. WorkbookEditionController records the old deck's first and
' last sheet indexes and the counts of sheets removed and added when it is built. It then uses
' them to place the new sheets after the old deck, delete the old deck's sheets, shift the indexes
' of later decks and swap the metadata entries. WorkbookHelper holds the shared workbook
' operations and readers for the active sheet and workbook names.
Imports ExcelInterop = Microsoft.Office.Interop.Excel
Imports LorviLin.Engine.LibraryV2.Storage.Excel
Imports LorviLin.Engine.LibraryV2.Storage.Excel.Sheet
Imports LorviLin.Engine.LibraryV2.Storage.Excel.SheetDeck
Imports LorviLin.Engine.LibraryV2.Storage.StoredContent
Imports LorviLin.Engine.LibraryV2.Storage.LocalCache
Imports LorviLin.Engine.Tools.Extensions
Imports OsWrapper = LorviLin.Engine.Tools.OfficeWrapper
Imports LorviLin.Engine.LibraryV2.Publish.Thumbnail

Namespace LibraryV2.Publish.ExcelPublisher.Sheet

    Class WorkbookEditionController
        'First and last sheet index of the cachedItemToRemove
        Private ReadOnly Property FirstIndex As Integer
        Private ReadOnly Property LastIndex As Integer
        Private ReadOnly Property SheetsToRemoveCount As Integer
        Private ReadOnly Property SheetsToAddCount As Integer
        Private ReadOnly Property SheetsToAdd As ExcelInterop.Sheets
        Private ReadOnly Property CachedItemToRemove As ICache(Of IStoredItem)

        ''' <summary>
        ''' A Nothing item means nothing is replaced, so the indexes and the remove count are zero.
        ''' Otherwise the stored item must be an IStoredSheetDeck, or DirectCast throws. Its
        ''' SubItems must also be non-empty, or First throws.
        ''' </summary>
        Public Sub New(itemToRemove As ICache(Of IStoredItem), sheetsToAdd As ExcelInterop.Sheets)
            CachedItemToRemove = itemToRemove
            Me.SheetsToAdd = sheetsToAdd
            If itemToRemove IsNot Nothing Then
                Dim subItems = DirectCast(itemToRemove.StoredItem, IStoredSheetDeck).SubItems
                FirstIndex = subItems.First().SheetIndex
                LastIndex = subItems.Last().SheetIndex
                SheetsToRemoveCount = subItems.Count()
            Else
                FirstIndex = 0
                LastIndex = 0
                SheetsToRemoveCount = 0
            End If
            SheetsToAddCount = If(sheetsToAdd IsNot Nothing, sheetsToAdd.Count, 0)
        End Sub

        Public Sub ShiftIndexes(storedItems As IEnumerable(Of IStoredItem))
            ShiftIndexes(storedItems.OfType(Of IStoredSheetDeck)())
        End Sub

        ''' <summary>
        ''' Only sheets after the old deck's last index move; the old deck's own sheets are left
        ''' alone. For example, removing sheets 3–4 and adding three sheets gives a difference of
        ''' +1, so a sheet at index 6 becomes 7.
        ''' </summary>
        Private Sub ShiftIndexes(decks As IEnumerable(Of IStoredSheetDeck))
            Dim sheetCountDifference = (SheetsToAddCount - SheetsToRemoveCount)
            decks.SelectMany(Function(deck) deck.SubItems).Where(Function(sheet) (sheet.SheetIndex > LastIndex)).ToList().
                        ForEach(Sub(sheet) sheet.SheetIndex += sheetCountDifference)
        End Sub

        ''' <summary>
        ''' The insertion point is the old deck's last sheet (FirstIndex 3 and two sheets to remove
        ''' gives after = 4). It is computed from the old deck's positions, so it points there only
        ''' while those sheets are still in the workbook.
        ''' </summary>
        Public Sub AddToWorkbook(workbook As ExcelInterop.Workbook)
            If SheetsToAdd Is Nothing Then Exit Sub
            WorkbookHelper.AddSheetsToWorkbook(workbook, SheetsToAdd, FirstIndex + SheetsToRemoveCount - 1)
        End Sub

#Region "Delete sheets"

        Public Sub RemoveFromWorkbook(workbook As ExcelInterop.Workbook)
            If CachedItemToRemove Is Nothing Then Exit Sub
            DeleteFromWorkbook(CachedItemToRemove.StoredItem, workbook)
        End Sub

        Private Shared Sub DeleteFromWorkbook(storedItem As IStoredItem, workbook As ExcelInterop.Workbook)
            Dim sheetDeckStored = DirectCast(storedItem, IStoredSheetDeck)
            Dim storedSheetIndexes As List(Of Integer) = sheetDeckStored.SubItems.Select(Function(sheet) sheet.SheetIndex).ToList()

            ' Deletion is by position, so the stored indexes must match the workbook's current
            ' sheet order.
            WorkbookHelper.DeleteFromWorkbook(workbook, storedSheetIndexes)
        End Sub

        Public Sub AddToMetadata(storedItems As List(Of IStoredItem), name As String, id As String, tags As Tags)
            If SheetsToAdd Is Nothing Then Exit Sub
            Dim sheetDeckFactory As New StoredSheetDeckFactory(New ThumbnailCreator)
            ' The new deck is recorded as starting at FirstIndex, which is where its sheets sit
            ' once the old deck's sheets before them are deleted.
            Dim sheetDeck As IStoredSheetDeck = sheetDeckFactory.Build(SheetsToAdd, name, FirstIndex)
            sheetDeck.Id = id
            sheetDeck.Tags = tags
            storedItems.Add(sheetDeck)
        End Sub

        Public Sub RemoveFromMetadata(storedItems As List(Of IStoredItem))
            If CachedItemToRemove Is Nothing Then Exit Sub
            ' Removal is by reference, so only the exact cached stored item instance is taken out
            ' of the list.
            storedItems.Remove(CachedItemToRemove.StoredItem)
        End Sub

#End Region

    End Class

    Public Class WorkbookHelper

        Public Shared Sub DeleteFromWorkbook(workbook As ExcelInterop.Workbook, storedSheetIndexes As List(Of Integer))
            Dim workSheets As OsWrapper.Sheet.WorkSheetsAndCharts = workbook.WorksheetsAndCharts()
            Dim nbSheets = workSheets.Count()
            ' The loop walks from the last sheet down, so each deletion renumbers only sheets
            ' already visited. This keeps the lower stored indexes valid for the rest of the loop.
            For i = nbSheets To 1 Step -1
                If storedSheetIndexes.Contains(i) Then
                    Dim sheetToDelete As OsWrapper.Sheet.ISheet = workSheets(i)
                    sheetToDelete.Delete()
                End If
            Next
        End Sub

        Public Shared Sub AddSheetsToWorkbook(workbook As ExcelInterop.Workbook, sheets As ExcelInterop.Sheets, after As Integer)
            ' A workbook with a protected structure cannot take new sheets, so this fails early
            ' with a user-facing message.
            If workbook.ProtectStructure Then Throw New Common.Exceptions.ErrorMessageException(Common.Language.Messages.LibraryV2.Publish.CannotAddSheetsToProtectedWorkbook)
            Dim t_sheets As ExcelInterop.Sheets = workbook.Sheets
            ' Copies all the given sheets as a block, placed directly after the sheet at position
            ' "after" in the target workbook.
            sheets.Copy(After:=t_sheets(after))
        End Sub

        Public Shared Function GetActiveSheetName() As String
            Dim workbook As ExcelInterop.Workbook = Engine.Excel.Application.ActiveWorkbook
            Dim currentSheet As Object = workbook.ActiveSheet
            Dim rpcRetryWrapper As New Tools.RpcRetryWrapper
            ' ActiveSheet is typed Object, so Name is read late-bound inside the retried function
            ' on each attempt.
            Return rpcRetryWrapper.RetryFunction(Function() CStr(currentSheet.Name), True)
        End Function

        Public Shared Function GetActiveWorkbookName() As String
            Dim workbook As ExcelInterop.Workbook = Engine.Excel.Application.ActiveWorkbook
            Dim name As String = workbook.Name
            Dim rpcRetryWrapper As New Tools.RpcRetryWrapper
            Return rpcRetryWrapper.RetryFunction(Function() name, True)
        End Function

    End Class

End Namespace
