' Copies the sheets of stored sheet decks from the local cache into the active Excel workbook,
' placing them right after the active sheet and giving them their stored names. For each deck,
' Insert opens a read-only temporary copy of the cached content file and picks the stored sheet
' indexes out of it. It moves those sheets behind the current sheet, copying them instead if the
' move fails, then renames the sheets that now follow the current sheet in stored order. Usage is
' tracked before the attempt, and the insertion counter is raised only after success. Any failure
' in between is rethrown as a message naming the deck.
Imports Microsoft.Office.Interop.Excel
Imports LorviLin.Common
Imports LorviLin.Common.Language
Imports LorviLin.Engine.LibraryV2.Storage.Excel.Sheet
Imports LorviLin.Engine.LibraryV2.Storage.Excel.SheetDeck
Imports LorviLin.Engine.LibraryV2.Storage.LocalCache
Imports LorviLin.Engine.Enums
Imports LorviLin.Engine.Tools
Imports LorviLin.Engine.Tools.Extensions
Imports LorviLin.Engine.Tools.NinjectHelpers
Imports LorviLin.Engine.Tools.OfficeWrapper.Sheet
Imports LorviLin.Engine.Tools.TemporaryDocument
Imports LorviLin.Engine.LibraryV2.Tracking

Namespace LibraryV2.Insert
Friend Class SheetsInserter
    Implements IItemsInserter

    ReadOnly _cachedSheetDecks As IEnumerable(Of ICache(Of IStoredSheetDeck))

    Sub New(cachedSheetDeck As ICache(Of IStoredSheetDeck))
        Me.New(New ICache(Of IStoredSheetDeck)() {cachedSheetDeck})
    End Sub

    Sub New(cachedSheetDecks As IEnumerable(Of ICache(Of IStoredSheetDeck)))
        Me._cachedSheetDecks = cachedSheetDecks
    End Sub

    Public Sub Insert() Implements IItemsInserter.Insert
        Dim [lib] As Workbook = Engine.Excel.Application.ActiveWorkbook

        ' A protected workbook structure forbids adding sheets, so the whole batch is refused up
        ' front with a user message.
        If [lib].ProtectStructure Then Throw New Exceptions.ImpossibleActionMessageException(Messages.Instance.Excel.WbProtected)

        ' Decks are inserted one after another; a failing deck throws and stops the remaining
        ' ones, while decks already inserted stay in the workbook.
        For Each cachedSheetDeck In Me._cachedSheetDecks
            Insert(cachedSheetDeck, [lib])
        Next
    End Sub

    Private Shared Sub Insert(cachedSheetDeck As ICache(Of IStoredSheetDeck), destinationWorkbook As Workbook)
        NinjectKernel.Get(Of ILibraryInsertionTracking)().TrackInsertion(cachedSheetDeck)
        Try
            Using tempWb As New TemporaryWorkbookCopy(cachedSheetDeck.CachedStorageUnit.GetContentFile)
                Dim temporarySourceWorkbook = tempWb.OpenInReadOnly

                Dim currentSheet = destinationWorkbook.ActiveWorksheetOrChart
                InsertSheets(cachedSheetDeck, temporarySourceWorkbook, currentSheet)

                ' The inserted sheets sit directly after the current sheet, so the first is at its
                ' index plus one; with the current sheet at 3, renaming starts at 4 and advances
                ' one position per stored sub-item.
                Dim firstAddedSheetInDestinationWorkbookIndex As Integer = currentSheet.Index + 1
                RenameInsertedSheets(cachedSheetDeck, destinationWorkbook, firstAddedSheetInDestinationWorkbookIndex)
            End Using
            NinjectKernel.Get(Of IInsertionsCounter).IncrementCounter(cachedSheetDeck.StoredItem)
        Catch ex As Exception
            Throw New Exceptions.ErrorMessageException(
                String.Format(Messages.LibraryV2.Insert.CouldNotInsertSheetDeck, cachedSheetDeck.StoredItem.Name), ex)
        End Try
    End Sub

    Private Shared Sub InsertSheets(cachedSheetDeck As ICache(Of IStoredSheetDeck), sourceWorkbook As Workbook, destinationSheet As ISheet)
        Dim storedSubItems As IStoredSheet() = cachedSheetDeck.StoredItem.SubItems

        ' SheetIndex values select all stored sheets at once by passing an index array to Sheets.
        Dim destinationIndex = storedSubItems.Select(Of Integer)(
            Function(item As IStoredSheet) item.SheetIndex).ToArray
        Dim sheetsInSourceWorkbook As Sheets = sourceWorkbook.Sheets(destinationIndex)

        Move(sourceWorkbook, sheetsInSourceWorkbook, destinationSheet)
    End Sub

    Private Shared Sub Move(sourceWorkbook As Workbook, sourceSheets As Sheets, destinationSheet As ISheet)
        Try
            ' The extra sheet keeps the source workbook non-empty, since Excel refuses to move
            ' every sheet out of a workbook; if the move still throws, the sheets are copied
            ' instead.
            sourceWorkbook.Sheets.Add()
            sourceSheets.Move(After:=destinationSheet.Object)
        Catch ex As Exception
            sourceSheets.Copy(After:=destinationSheet.Object)
        End Try
    End Sub

    Private Shared Sub RenameInsertedSheets(cachedSheetDeck As ICache(Of IStoredSheetDeck), destinationWorkbook As Workbook,
                                            firstAddedSheetIndex As Integer)
        Dim counter As Integer = firstAddedSheetIndex
        For Each subItem In cachedSheetDeck.StoredItem.SubItems
            RenameInsertedSheet(destinationWorkbook.WorksheetsAndCharts(counter), subItem.Name)
            counter += 1
        Next
    End Sub

    Private Shared Sub RenameInsertedSheet(insertedSheet As ISheet, name As String)
        Dim count As Integer = 1
        Dim result As Boolean
        ' Tries the plain name, then "name (2)" up to "name (19)"; for example, if "Sales" already
        ' exists the sheet becomes "Sales (2)". If all 19 attempts fail, the sheet keeps the name
        ' Excel gave it.
        Do Until result OrElse count = 20
            result = RenameInsertedSheet(insertedSheet, name, count)
            count += 1
        Loop
    End Sub

    ''' <summary>
    ''' Exceptions from a clashing or invalid name are expected here and turned into False; the
    ''' attribute keeps the debugger from stopping on them.
    ''' </summary>
    <DebuggerNonUserCode()>
    Private Shared Function RenameInsertedSheet(insertedSheet As ISheet, name As String, count As Integer) As Boolean
        Try
            Dim suffix As String = If(count > 1, $" ({count})", String.Empty)
            insertedSheet.Name = $"{name}{suffix}"
        Catch
            Return False
        End Try

        Return True
    End Function

End Class
End Namespace
