' Turns the visible worksheets and chart sheets of an Excel workbook into stored sheet records,
' either all in one deck or one deck per sheet. Each sheet gets fresh GUIDs, the current Windows
' user name and the current UTC time. Its text is the text constants found in the top-left corner
' of its used range. Only the first MaxThumbnailsCount sheets, counted from firstSheetIndex, get a
' thumbnail. Failures while reading text are logged or swallowed, so the sheet is still stored.
Imports LorviLin.Engine.LibraryV2.Publish.Thumbnail
Imports LorviLin.Engine.LibraryV2.Storage.Excel.Sheet
Imports LorviLin.Engine.LibraryV2.Storage.StoredContent
Imports LorviLin.Engine.Tools
Imports LorviLin.Engine.Tools.Extensions
Imports LorviLin.Engine.Tools.OfficeWrapper.Sheet
Imports Microsoft.Office.Interop

Namespace LibraryV2.Storage.Excel.SheetDeck
    Friend Class StoredSheetDeckFactory
        ''' <summary>
        ''' Sheets whose offset from firstSheetIndex is 20 or more get neither a thumbnail file name
        ''' nor thumbnail bytes.
        ''' </summary>
        Private Const MaxThumbnailsCount As Integer = 20

        Private ReadOnly Property ThumbnailCreator As IThumbnailCreator

        Public Sub New(thumbnailCreator As IThumbnailCreator)
            Me.ThumbnailCreator = thumbnailCreator
        End Sub

        Public Function Build(sheets As MsExcel.Sheets, name As String, Optional firstSheetIndex As Integer = 1) As IStoredSheetDeck
            Dim storedSheets As New List(Of IStoredSheet)

            ' index advances only for visible sheets, so hidden sheets leave no gaps: with
            ' firstSheetIndex 1 and sheets visible, hidden, visible, the stored indices are 1 and
            ' 2.
            Dim index = firstSheetIndex
            For Each visibleSheet In sheets.WorksheetsAndCharts.Where(Function(sh) sh.Visible = MsExcel.XlSheetVisibility.xlSheetVisible)
                storedSheets.Add(Build(visibleSheet, index, firstSheetIndex))
                index += 1
            Next

            Return New StoredSheetDeck(storedSheets, Guid.NewGuid.ToString(), name, New Tags())
        End Function

        Public Function BuildIndividually(sheets As MsExcel.Sheets, Optional firstSheetIndex As Integer = 1) As List(Of IStoredSheetDeck)
            Dim sheetDecks As New List(Of IStoredSheetDeck)

            Dim index = firstSheetIndex
            For Each visibleSheet In sheets.WorksheetsAndCharts.Where(Function(sh) sh.Visible = MsExcel.XlSheetVisibility.xlSheetVisible)
                ' Each deck here holds exactly one sheet and takes that sheet's name, yet index
                ' still runs across all decks, so the thumbnail cap applies to the whole batch.
                Dim storedSheets = New List(Of IStoredSheet) From {Build(visibleSheet, index, firstSheetIndex)}
                sheetDecks.Add(New StoredSheetDeck(storedSheets, Guid.NewGuid.ToString(), visibleSheet.Name, New Tags()))
                index += 1
            Next

            Return sheetDecks
        End Function

        Private Function Build(sheet As ISheet, index As Integer, firstSheetIndex As Integer) As IStoredSheet
            Return Build(sheet, sheet.Name, Environment.UserName, Date.Now.ToUniversalTime(), index, firstSheetIndex)
        End Function

        Public Function Build(sheet As ISheet, name As String, lastEditor As String, lastModificationDate As DateTime, index As Integer, firstSheetIndex As Integer) As IStoredSheet
            Dim id = Guid.NewGuid.ToString()
            Dim text = GetText(sheet)
            Dim thumbnailFileNameWithoutExtension As String = Nothing
            Dim thumbnail As Byte() = Nothing

            ' With firstSheetIndex 1, indices 1 to 20 give offsets 0 to 19 and get thumbnails;
            ' index 21 gives offset 20 and leaves both thumbnail fields Nothing.
            If index - firstSheetIndex < MaxThumbnailsCount Then
                thumbnailFileNameWithoutExtension = Guid.NewGuid.ToString()
                thumbnail = GetSheetThumbnail(sheet.Object)
            End If

            Return New StoredSheet(id, name, text, index, lastEditor, lastModificationDate, thumbnailFileNameWithoutExtension, thumbnail, New Tags())
        End Function

        Private Shared Function GetText(sheet As ISheet) As String
            ' Chart sheets are not Worksheet wrappers, so their text is Nothing.
            Dim excelSheet = TryCast(sheet, Worksheet)
            If excelSheet Is Nothing Then Return Nothing
            Return GetText(excelSheet.Sheet)
        End Function

        Private Shared Function GetText(excelWorksheet As MsExcel.Worksheet) As String
            ' Each cell's text is appended after a space, so a non-empty result starts with a
            ' space. If an exception hits mid-loop, the text gathered so far is still returned.
            Dim text As String = ""
            Try
                Dim cells = GetCellsToParse(excelWorksheet)
                ' Nothing here means no cell in the corner holds a text constant.
                If cells Is Nothing Then Return Nothing
                For Each cell As MsExcel.Range In cells
                    text &= " " & CStr(cell.Text)
                Next
            Catch ex As Exception
                Common.Logging.Log.Error($"Exception when trying to get the text content of the first cells of sheet {excelWorksheet.Name}", ex)
            End Try
            Return text
        End Function

        Private Shared Function GetCellsToParse(excelWorksheet As MsExcel.Worksheet) As MsExcel.Range
            Dim firstCells As MsExcel.Range = excelWorksheet.UsedRange
            Dim rows As MsExcel.Range = firstCells.Rows
            Dim columns As MsExcel.Range = firstCells.Columns
            ' The used range starts at its first used cell, not necessarily A1, and is cut to at
            ' most 10 by 10; a 50-row, 3-column used range becomes 10 by 3.
            Dim maxRowsCount As Integer = Math.Min(10, rows.Count)
            Dim maxColumnsCount As Integer = Math.Min(10, columns.Count)

            Dim resizedCells As MsExcel.Range = firstCells.Resize(maxRowsCount, maxColumnsCount)

            Return GetCellsWithText(resizedCells)
        End Function

        ''' <summary>
        ''' Checks if one of the cells has text
        ''' </summary>
        ''' <returns>Nothing if no cells with text</returns>
        Private Shared Function GetCellsWithText(firstCells As MsExcel.Range) As MsExcel.Range
            Try
                ' Excel raises an error when no cells match, which the catch turns into Nothing.
                Return firstCells.SpecialCells(MsExcel.XlCellType.xlCellTypeConstants, MsExcel.XlSpecialCellsValue.xlTextValues)
            Catch
                Return Nothing
            End Try
        End Function

        Private Function GetSheetThumbnail(sheet As Object) As Byte()
            Dim excelSheet = TryCast(sheet, MsExcel.Worksheet)
            If excelSheet IsNot Nothing Then
                Return ThumbnailCreator.CreateThumbnail(excelSheet)
            End If

            ' Anything that is not a Worksheet is cast to Chart.
            Dim excelChart = TryCast(sheet, MsExcel.Chart)
            Return ThumbnailCreator.CreateThumbnail(excelChart)
        End Function
    End Class


End Namespace
