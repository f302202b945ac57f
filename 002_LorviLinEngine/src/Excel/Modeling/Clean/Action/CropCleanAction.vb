Imports System.IO
Imports System.Text.RegularExpressions
Imports DocumentFormat.OpenXml
Imports DocumentFormat.OpenXml.Packaging
Imports DocumentFormat.OpenXml.Spreadsheet
Imports LorviLin.Common.Attributes
Imports LorviLin.Common.Extensions.LinqToOpenXml
Imports LorviLin.Common.Language
Imports LorviLin.Engine.Excel.Modeling.Clean.Data
Imports LorviLin.Engine.Excel.Modeling.Clean.Settings
Imports LorviLin.Engine.ExcelToolbox.Modeling.Clean.SpreadsheetDocumentClean
Imports CleanActionMessages = LorviLin.Common.Language.UiMessages.ExcelMessages.ModelingMessages.CleanMessages.CleanActionMessages

Namespace Excel.Modeling.Clean.Action
    ''' <inheritdoc />
    ''' <summary>
    ''' Delete data in areas that are outside of the used range to ensure that the used range of each worksheet is limited to <see cref="Margin"/> cells after the last non empty cells.
    ''' </summary>
    ''' <remarks>
    ''' When left uncleaned, a weird area may be visible when the document is opened with software other than Excel or when it is opened in Excel in compatibility mode (one example is LibreOffice's compatibility mode, but also Excel's Review > Compatibility > Check Compatibility ...).
    ''' </remarks>
    <Serializable, Marshalling>
    <SerializedIn("Cross domain Marshalling", Common.Attributes.Method.Send)>
    Friend Class CropCleanAction
        Implements ICleanAction

        Private ReadOnly _progress As String
        Private ReadOnly _excelCleanWorksheetBatchSize As Integer

        ''' <summary>
        ''' The size of the margin after the last non null cell in both directions to retain before starting to delete data.
        ''' </summary>
        Private Const Margin As Integer = 20
        ''' <summary>
        ''' The pattern is anchored and allows only uppercase column letters followed by digits, so
        ''' a reference with "$" does not match.
        ''' </summary>
        Private Shared ReadOnly CellRegex As New Regex("^(?<column>[A-Z]+)(?<row>\d+)$", RegexOptions.Compiled)
        ''' <summary>
        ''' This takes the end cell of the dimension. "A1:Z99" gives column Z and row 99, and "B3"
        ''' gives column B and row 3.
        ''' </summary>
        Private Shared ReadOnly DimensionRegex As New Regex("^(?:[A-Z]+\d+:)?(?<column>[A-Z]+)(?<row>\d+)$")

        ''' <summary>
        ''' Worksheets with more cells with data than this are not cropped.
        ''' </summary>
        ''' <remarks>
        ''' Quote :
        ''' <code>Maximum number of columns	16,384 columns
        ''' Maximum number of rows	1,048,576 rows
        ''' Column width	255 characters
        ''' Row height	409 points
        ''' </code>
        ''' <a href="https://support.microsoft.com/en-us/office/excel-specifications-and-limits-1672b34d-7043-467e-8e27-269d656771c3">Excel specifications and limits</a>
        ''' </remarks>
        Private Const MaxCellWithDataCount As Integer = 3000000
        ' The used range is limited to 20 cells after the last data cell (last row & last column)
        Private _numberOfWorksheets As Integer = 0
        ''' <summary>
        ''' Only sheets cropped successfully advance this count. It drives both the reopen interval
        ''' and the progress text.
        ''' </summary>
        Private _worksheetNumber As Integer = 0

        Protected ReadOnly Property Name As String = "CropCleanAction"

        Protected ReadOnly Property Description As String = Messages.Instance.Excel.Modeling.Clean.CleanAction.CropAction

        Protected ReadOnly Property Failure As String
        Protected ReadOnly Property IsCellByCell As Boolean = True
        Public Property Report As New CleanReport Implements ICleanAction.Report

        Private ReadOnly Property ShouldReopenSpreadsheetDocument As Boolean
            Get
                ' With a batch size of 10, the document is reopened before the 11th, 21st and
                ' later successful sheets. After a failed sheet the count stays on a multiple, so
                ' the document is reopened again.
                Return _worksheetNumber > 0 AndAlso _worksheetNumber Mod _excelCleanWorksheetBatchSize = 0
            End Get
        End Property

        Public Sub New(settings As IExcelCleanSettings, messages As CleanActionMessages)

            _excelCleanWorksheetBatchSize = settings.ExcelCleanWorksheetBatchSize
            Description = messages.CropAction
            Failure = messages.CropFailure
            _progress = messages.CropProgress

        End Sub

        Public Function Clean(spreadsheetDocumentWrapper As SpreadsheetDocumentCleanWrapper) As CleanReport _
            Implements ICleanAction.Clean
            Try
                Dim spreadsheetDocument As SpreadsheetDocument = spreadsheetDocumentWrapper.SpreadsheetDocument
                Dim workbookPart As WorkbookPart = spreadsheetDocument.WorkbookPart

                ' Part IDs are kept instead of parts. The parts belong to a document instance that
                ' is disposed, but the IDs still resolve after the same file is reopened.
                Dim worksheetPartIds = workbookPart.WorksheetParts.Select(Function(worksheetPart) workbookPart.GetIdOfPart(worksheetPart)) _
                                                   .ToList()

                'N.B. We will have to reopen the workbook to avoid memory overflow in large files (Open XML SDK doesn't dispose Open XML parts that have been loaded)

                _numberOfWorksheets = worksheetPartIds.Count
                _worksheetNumber = 0

                For Each worksheetPartId In worksheetPartIds
                    If spreadsheetDocumentWrapper.HasBeenCanceled Then
                        Exit For
                    End If

                    If ShouldReopenSpreadsheetDocument Then
                        ' The document is opened editable, so disposing it saves the crops already
                        ' made before the file is reopened.
                        spreadsheetDocument.Dispose()
                        ' Only the local variable points to the new document here. The wrapper
                        ' still holds the disposed one until the end of the loop.
                        spreadsheetDocument = TryOpenSpreadsheetDocument(spreadsheetDocumentWrapper.WorkbookFullName)
                    End If

                    If Not CropWorksheet(spreadsheetDocument, worksheetPartId) Then
                        Report.Failed += 1
                        Continue For
                    End If

                    _worksheetNumber += 1


                    spreadsheetDocumentWrapper.Progress = String.Format(_progress, _worksheetNumber, _numberOfWorksheets)
                Next

                spreadsheetDocument.Dispose()
                ' The wrapper gets a fresh document, so later actions do not use the disposed one.
                ' This also happens after a cancel.
                spreadsheetDocumentWrapper.SpreadsheetDocument = TryOpenSpreadsheetDocument(spreadsheetDocumentWrapper _
                                                                                            .WorkbookFullName)
                Return Report
            Catch ex As OutOfMemoryException
                Throw New Exception("out of mem")
            End Try
        End Function

        ''' <summary>
        ''' Crops the used range of the worksheet with the given <paramref name="worksheetPartId"/> and returns whether it was successful.
        ''' </summary>

        ''' <remarks>It may fail if the used range is too large for the current version of Excel to handle.</remarks>
        Private Function CropWorksheet(ByRef spreadsheetDocument As SpreadsheetDocument, worksheetPartId As String) As Boolean

            ' The part is looked up on the current document, which may have just been reopened.
            Dim worksheetPart = CType(spreadsheetDocument.WorkbookPart.GetPartById(worksheetPartId), WorksheetPart)
            Dim usedRange = GetUsedRange(worksheetPart)

            ' These defaults apply when no cell has a value. Rows then stay kept up to row 21 (1 +
            ' Margin).
            Dim lastRowWithData = "1"
            Dim lastColumnWithData = "A"
            Dim cellCount As Long = 0
            GetLastRowAndColumnWithData(worksheetPart, lastRowWithData, lastColumnWithData, cellCount)

            Dim lastRowAndColumn = GetLastCellInUsedRange(usedRange)

            Dim lastRowInUsedRange = lastRowAndColumn.Groups("row").Value
            Dim lastColumnInUsedRange = lastRowAndColumn.Groups("column").Value


            ' The count is only known after the full scan. A sheet above the limit is left as is
            ' and counted as failed.
            If cellCount > MaxCellWithDataCount Then
                Return False
            End If

            Dim sheetData = worksheetPart.Worksheet.GetFirstChild(Of SheetData)()
            DeleteCellsUsingTheObjectModel(sheetData, lastRowWithData, lastColumnWithData, lastRowInUsedRange _
                                           , lastColumnInUsedRange)
            Return True
        End Function

        ''' <summary>
        ''' See https://github.com/dotnet/Open-XML-SDK/blob/7c6c0ce7091fd8263353bd3bcc35d88e3c9c4008/samples/SpreadsheetApp/SpreadsheetApp/SLCell.cs#L364
        ''' </summary>
        Private Shared Function TryOpenSpreadsheetDocument(path As String, Optional retryCount As Integer = 5 _
                                                          ) As SpreadsheetDocument
            ' Opening is tried up to 6 times in total.
            Try
                Return SpreadsheetDocument.Open(path, True)
            Catch
                If retryCount = 0 Then
                    Throw
                End If

                ' The waits are 100/5, 100/4, 100/3, 100/2 and 100/1 ms, which is about 20, 25,
                ' 33, 50 and 100 ms, or roughly 228 ms in all.
                Threading.Thread.Sleep(100 / retryCount)
                Return TryOpenSpreadsheetDocument(path, retryCount - 1)
            End Try
        End Function

        ''' <returns>the range (ex: "A1:Z99" but "A1") defining the area on which macros will run. This area is referred to as the used range in Excel's nomenclature.</returns>
        Private Shared Function GetUsedRange(worksheetPart As WorksheetPart) As String

            'Use a memory optimised method not to fully load the worksheet part and avoiding unreferenced sharedTexts (https://stackoverflow.com/a/16741715)
            Using reader As OpenXmlReader = OpenXmlReader.Create(worksheetPart)
                ' Only the dimension element is loaded, and the first one found is returned.
                While reader.Read()
                    If reader.ElementType <> GetType(SheetDimension) Then Continue While
                    Dim sheetDimension = CType(reader.LoadCurrentElement(), SheetDimension)
                    Return sheetDimension.Reference.Value
                End While
            End Using

            'We have no packages with empty worksheet parts (they all have the dimension element), so it's not a valid scenario (the spreadsheet won't even open).
            Throw New Exception("should be unreachable") 'coverage: never


        End Function

        Private Sub DeleteCellsUsingTheObjectModel(sheetData As SheetData, lastRowWithData As String,
                                                   lastColumnWithData As String, lastRowInUsedRange As String,
                                                   lastColumnInUsedRange As String)

            ' If the last data row is 50, rows from 71 onward can be removed.
            Dim numberLastRowWithData As Integer = CInt(lastRowWithData) + Margin
            Dim numberLastColumnWithData As String = ColumnComparison.NextColumn(lastColumnWithData, Margin)
            Dim numberLastColumnWithDataIndex = ColumnComparison.ColumnIndex(numberLastColumnWithData)

            ' Nothing is deleted unless the used range reaches beyond the data plus the margin.
            Dim shouldDeleteRows As Boolean = CInt(lastRowInUsedRange) > numberLastRowWithData
            Dim shouldDeleteColumns As Boolean = ColumnComparison.GreaterThan(lastColumnInUsedRange, numberLastColumnWithData)

            If Not (shouldDeleteRows OrElse shouldDeleteColumns) Then
                Return
            End If

            Dim deleteOtherRows As Boolean = False
            Dim rows = sheetData.Elements(Of Row).ToList()

            For Each row In rows

                ' After the first removal, every later row is removed without checking its index.
                If shouldDeleteRows AndAlso (deleteOtherRows OrElse row.RowIndex.Value > numberLastRowWithData) Then
                    Dim count = row.Elements(Of Cell).Count()


                    'No need to check for greater row index here : We know that the Row node readers returns them in order

                    row.Remove()
                    ' This counts the cells removed, not rows, so an empty row adds 0.
                    Report.Success += count

                    deleteOtherRows = True
                    Continue For
                End If

                If Not shouldDeleteColumns Then
                    Continue For
                End If

                Dim spans = row.Spans
                ' The upper bound of spans is the highest column index in the row, so rows ending
                ' within the margin are skipped without scanning their cells. Rows without spans
                ' are never trimmed.
                If spans Is Nothing OrElse CInt(spans.InnerText _
                                                    .Split(":"c) _
                                                    .Last()) <= numberLastColumnWithDataIndex Then
                    Continue For
                End If

                Dim cells = row.Elements(Of Cell).ToArray()

                If cells.Length = 0 Then
                    Continue For
                End If

                'There are cells in this line after the last cell with data + margin. Let's delete all columns after that with dichotomy research
                Dim indexStart = FindCellInRowDichotomy(cells, numberLastColumnWithData, 0, cells.Length)

                For i = indexStart To cells.Length - 1
                    cells(i).Remove()
                    Report.Success += 1
                Next
            Next

        End Sub

        ''' <summary>
        ''' executes a sort of dichotomy search to find the first node after deleteColumnsFromColumn
        ''' </summary>
        Private Shared Function FindCellInRowDichotomy(cells() As Cell, deleteColumnsFromColumnName As String, leftBound As Integer, rightBound As Integer) As Integer

            ' This searches the half-open range [leftBound, rightBound). It returns the first
            ' index whose column is greater than the target, or cells.Length if there is none, in
            ' which case nothing is removed.
            If rightBound = leftBound Then
                Return leftBound
            End If

            Dim index = CInt(System.Math.Floor((rightBound + leftBound) / 2))
            Dim cell = cells(index)

            ' A cell in exactly the target column is kept. Only later columns fall to the right.
            If ColumnComparison.GreaterThan(CellRegex.Match(cell.CellReference.Value).Groups("column").Value, deleteColumnsFromColumnName) Then
                Return FindCellInRowDichotomy(cells, deleteColumnsFromColumnName, leftBound, index)
            End If

            Return FindCellInRowDichotomy(cells, deleteColumnsFromColumnName, index + 1, rightBound)

        End Function

        Private Shared Function GetLastCellInUsedRange(usedRange As String) As Match

            Dim lastRowAndColumn = DimensionRegex.Match(usedRange)

            'SheetDimension is the Open XML attribute that defines the usedRange tag in the xml worksheet part.
            'It can be a range (ex: "A1:Z99" but also "A1") defining the area on which macros will run.
            'This area is referred to as the used range in Excel's nomenclature.

            If Not lastRowAndColumn.Success Then
                Throw New Exception("no dimension in the sheet, shouldn't happen")
            End If

            Return lastRowAndColumn

        End Function

        Private Shared Sub GetLastRowAndColumnWithData(worksheetPart As WorksheetPart, ByRef lastRowWithData As String,
                                                       ByRef lastColumnWithData As String, ByRef cellCount As Long)

            Dim rowType As Type = GetType(Row)

            'Use a memory optimised method not to fully load the worksheet part and avoiding unreferenced sharedTexts (https://stackoverflow.com/a/16741715)
            Using reader As OpenXmlReader = OpenXmlReader.Create(worksheetPart)
                While reader.Read()
                    If reader.ElementType <> rowType Then Continue While
                    Dim row = CType(reader.LoadCurrentElement(), Row)
                    ' Only cells with a value count as data. Cells that carry only a style are
                    ' ignored.
                    Dim cellsWithData = row.Elements(Of Cell)().Where(Function(c) c.CellValue IsNot Nothing).ToList()
                    cellCount += cellsWithData.Count
                    ' The last cell with a value is taken as the rightmost, which assumes cells
                    ' are in column order.
                    Dim lastCellWithData = cellsWithData.Select(Function(c) c.CellReference) _
                        .LastOrDefault()

                    If lastCellWithData Is Nothing Then
                        Continue While
                    End If

                    Dim lastCellAddress = CellRegex.Match(lastCellWithData.Value)

                    If Not lastCellAddress.Success Then
                        ' A reference that does not fit CellRegex stops the whole Crop action with
                        ' an exception.
                        Throw New Exception()
                    End If

                    ' The row is overwritten by each row with data, so it ends as the last such
                    ' row in document order. The column is the maximum across all rows.
                    lastRowWithData = lastCellAddress.Groups("row").Value
                    Dim columnOfLastCellWithData = lastCellAddress.Groups("column").Value

                    If ColumnComparison.GreaterThan(columnOfLastCellWithData, lastColumnWithData) Then
                        lastColumnWithData = columnOfLastCellWithData
                    End If
                End While
            End Using

        End Sub

    End Class

End Namespace
