' Exports the tombstone previews returned by a search with no filters into a new Excel workbook,
' which the user names through a Save As dialog. ExportTombstonesAsync runs the steps in order:
' create the workbook, ask for the path, write the header and data rows, protect the sheet, then
' save. The workbook, worksheet and chosen path are kept in shared fields, so
' CreateWorkBookAndWorkSheet and SetExportPathOrThrow must run before any writing or saving.
' Column A holds the tombstone ID and each field follows in order from column B. Only the data
' cells between the ID column and the last two columns are colored as editable.
Imports Excel = Microsoft.Office.Interop.Excel
Imports Microsoft.Office.Interop.Excel
Imports LorviLin.Common.Language
Imports LorviLin.Common.Logging
Imports LorviLin.ContentRepository.FilteringModel
Imports LorviLin.ContentRepository.Tombstone.Services
Imports LorviLin.ContentRepository.Tombstone.TombstoneModel
Imports LorviLin.Engine.PowerpointToolbox
Imports LorviLin.Engine.Tools.Excel
Imports LorviLin.Engine.Tools.Extensions

Namespace PowerpointToolbox.Tombstone.ImportExport
    Public Class ExcelExport

        ''' <summary>
        ''' Header text for column A, which sits above the tombstone IDs.
        ''' </summary>
        Private Const ID As String = "ID"
        Private Const CreationDate As String = "CreationDate"
        Private Const LastModificationDate As String = "LastModificationDate"
        ''' <summary>
        ''' Excel's text format, so names and type labels in the two header rows are stored exactly
        ''' as written.
        ''' </summary>
        Private Const TextExcelFormat As String = "@"
        ''' <summary>
        ''' Shows whole numbers only; the stored cell values keep their full precision.
        ''' </summary>
        Private Const DoubleExcelFormat As String = "0"
        ''' <summary>
        ''' FormatData picks this format or the French one through LangManager.IsInFrench.
        ''' </summary>
        Private Const DefaultDateExcelFormat As String = "MM/dd/yyyy"
        Private Const FrenchDateExcelFormat As String = "dd/MM/yyyy"

        ''' <summary>
        ''' These fields are shared across calls, and each export overwrites them.
        ''' </summary>
        Private Shared _createdWb As Workbook
        Private Shared _exportPath As String
        Private Shared _worksheet As Worksheet

        Private Const FirstRowOrColumnIndexExcel As Integer = 1
        ''' <summary>
        ''' Excel's maximum row count, so a field's format covers its whole column below the
        ''' headers.
        ''' </summary>
        Private Const LastRowIndexInExcel As Integer = 1048576
        Private Const NumberOfNonEditableRows As Integer = 2 ' Fields Name and Fields Types
        Public Const FirstDataRowIndex As Integer = 3
        ''' <summary>
        ''' Column B; column A is reserved for the ID.
        ''' </summary>
        Private Const FirstDataColumnIndex As Integer = 2
        Private Const NonEditableColumnsOnTheRight As Integer = 2 'CreationTime & LastEdit

        ''' <summary>
        ''' Header cells for these fields show the internal Name instead of FriendlyName.
        ''' </summary>
        Private Shared ReadOnly TechnicalFields As String() = {CreationDate, LastModificationDate}
        Private Shared ReadOnly EditableCellColor As Integer = RGB(204, 229, 255)

        ''' <summary>
        ''' Locking only takes effect once ProtectFile protects the sheet, and it overrides the
        ''' blanket unlock done in WriteFieldsToExcelFile.
        ''' </summary>
        Private Shared Sub LockColumns(ParamArray columnIndices As Integer())
            For Each index As Integer In columnIndices
                Dim col As Range = _worksheet.Columns(index)
                col.Locked = True
            Next
        End Sub

        Private Shared Sub SetExportPathOrThrow(application As MsExcel.Application)
            _exportPath = GetDestinationpathFromUser(application)
            ' ElementAtOrDefault can return Nothing, so this check treats both Nothing and an
            ' empty path as a cancel; the message-less exception also skips saving.
            If String.IsNullOrWhiteSpace(_exportPath) Then
                _createdWb.CloseAndRelease
                Log.Info("Export Tombstones Canceled")
                Throw New ImportExportException()
            End If
        End Sub

        Private Shared Sub ProtectFile()
            ' Contents:=True enforces the Locked flags set earlier, while formatting, inserting,
            ' deleting, sorting and filtering stay allowed.
            _worksheet.Protect(DrawingObjects:=False, Contents:=True,
                               AllowFormattingCells:=True, AllowFormattingColumns:=True, AllowFormattingRows:=True,
                               AllowInsertingColumns:=True, AllowInsertingRows:=True, AllowInsertingHyperlinks:=True,
                               AllowDeletingColumns:=True, AllowDeletingRows:=True,
                               AllowSorting:=True, AllowFiltering:=True, AllowUsingPivotTables:=True)
        End Sub

        Private Shared Sub CreateWorkBookAndWorkSheet(application As MsExcel.Application)
            Dim workbooks = application.Workbooks
            ' xlWBATWorksheet creates a workbook with a single worksheet, and that sheet is taken
            ' at index 1 because Excel collections are 1-based.
            _createdWb = workbooks.Add(XlWBATemplate.xlWBATWorksheet)

            Dim sheets = _createdWb.Worksheets
            _worksheet = sheets(FirstRowOrColumnIndexExcel)
        End Sub

        Private Shared Sub TrySaveWorkbook(excelApplication As ApplicationLifetimeWrapper)
            ' Excel cannot open two workbooks with the same file name, so the conflict is reported
            ' with a message before SaveAs fails.
            If WorkbookWithTheSameNameIsOpened(excelApplication) Then
                Throw New ImportExportException(Messages.PowerPoint.Tombstone.ImportExport.ExcelExportSaveFileError)
            End If

            Try
                ' Without alerts, an existing file at the path is overwritten without a prompt;
                ' the Finally turns alerts back on even when SaveAs throws.
                excelApplication.Application.DisplayAlerts = False
                _createdWb.SaveAs(FileName:=_exportPath)
            Finally
                excelApplication.Application.DisplayAlerts = True
            End Try
        End Sub

        ''' <summary>
        ''' Marks the method as non-user code, so debuggers using Just My Code don't stop on the
        ''' lookup exception that is expected here.
        ''' </summary>
        <DebuggerNonUserCode>
        Private Shared Function WorkbookWithTheSameNameIsOpened(excelApplication As ApplicationLifetimeWrapper) As Boolean
            Dim app As MsExcel.Application = excelApplication.Application
            Dim openedWorkbooks = app.Workbooks
            Dim fileName As String = System.IO.Path.GetFileName(_exportPath)
            Try
                ' The indexer throws when no open workbook has this name, and the Catch turns that
                ' into False.
                Dim testWb As Workbook = openedWorkbooks(fileName)
                Return True
            Catch
                Return False
            End Try
        End Function

        Private Shared Sub WriteFieldsToExcelFile(fields As List(Of IField))
            ' Cells are locked by default, so all of them are unlocked first; later steps lock
            ' only the header rows and the chosen columns.
            _worksheet.Cells.Locked = False

            Dim cells = _worksheet.Cells
            Dim rows = _worksheet.Rows
            For nonEditableRow As Integer = FirstRowOrColumnIndexExcel To NumberOfNonEditableRows
                Dim row As Range = rows(nonEditableRow)
                row.NumberFormat = TextExcelFormat
                row.Locked = True
            Next

            ' Write ID field
            Dim cell As Range = cells(1, 1)
            cell.Value = ID
            Dim typeCell As Range = cells(2, 1)
            typeCell.Value = "Integer"

            ' Field i goes to column i + 2, so the first field lands in B and the third in D,
            ' matching the array layout in WriteTombstonesToExcelFile.
            For fieldIndex As Integer = 0 To fields.Count - 1
                Dim field As IField = fields(fieldIndex)
                Dim columnIndex As Integer = fieldIndex + 2

                Dim nameCell As Range = cells(1, columnIndex)
                Dim fieldTypeCell As Range = cells(2, columnIndex)
                WriteFieldName(field, nameCell)
                WriteFieldType(field, fieldTypeCell)

                Dim myRange As Range = cells.Range(cells(3, columnIndex), cells(LastRowIndexInExcel, columnIndex))
                FormatData(myRange, field.Type)
            Next
        End Sub

        Private Shared Sub WriteFieldName(field As IField, cell As Range)
            If TechnicalFields.Contains(field.Name) Then
                cell.Value = field.Name
            Else
                cell.Value = field.FriendlyName
            End If
        End Sub

        Private Shared Sub WriteFieldType(field As IField, cell As Range)
            cell.Value = field.Type.ToExportedString
        End Sub

        ''' <summary>
        ''' Only Date and Double columns get a format; other types keep the default one.
        ''' </summary>
        Private Shared Sub FormatData(column As Range, type As FieldType)
            Select Case type
                Case FieldType.Date
                    column.NumberFormat = If(LangManager.IsInFrench, FrenchDateExcelFormat, DefaultDateExcelFormat)
                Case FieldType.Double
                    column.NumberFormat = DoubleExcelFormat
                Case Else
            End Select
        End Sub

        Private Shared Sub WriteTombstonesToExcelFile(fields As List(Of IField), tombstones As List(Of PreviewTombstone))
            ' The array has one spare row beyond the data, which falls outside the range it is
            ' written to.
            Dim rowCount As Integer = tombstones.Count
            Dim columnCount = fields.Count

            ' array which will contains tombstones 
            Dim tombstoneArray = DirectCast(Array.CreateInstance(GetType(Object), rowCount + 1, columnCount + 1), Object(,))

            ' Write tombstones, ID included
            For tombstoneIndex = 0 To rowCount - 1
                Dim tombstone = tombstones(tombstoneIndex)

                tombstoneArray(tombstoneIndex, 0) = tombstone.Id.Id

                For fieldIndex As Integer = 0 To columnCount - 1
                    Dim field As IField = fields(fieldIndex)

                    ' A field the tombstone lacks leaves Nothing, so its cell stays empty. The
                    ' metadata key is that field's name in the tombstone's own database.
                    If tombstone.HasField(field) Then
                        tombstoneArray(tombstoneIndex, fieldIndex + FirstDataColumnIndex - 1) = tombstone.Metadata(field.FieldNames(tombstone.Id.Database))
                    End If
                Next
            Next


            ' Get tombstones range
            Dim cells = _worksheet.Cells
            ' Whatever their names say, this is cell A3, the next line is B3, rangeFirstColumn is
            ' the bottom-right cell, and rangeLastColumn is the bottom cell two columns left of
            ' it. For 3 fields and 2 tombstones, the data range is A3:D4, the editable range is
            ' B3:B4, and columns A, D and C get locked.
            Dim rangeFirstColumnIndex = cells(FirstDataRowIndex, FirstRowOrColumnIndexExcel)
            Dim rangeFirstRowIndex = cells(FirstDataRowIndex, FirstDataColumnIndex)
            Dim rangeLastColumnIndex = columnCount + FirstDataColumnIndex - 1
            Dim rangeLastRowIndex = FirstDataRowIndex + rowCount - 1
            Dim rangeFirstColumn = cells(rangeLastRowIndex, rangeLastColumnIndex)
            Dim rangeLastColumn = cells(rangeLastRowIndex, rangeLastColumnIndex - NonEditableColumnsOnTheRight)

            ' Write
            Dim cellRange = _worksheet.Range(rangeFirstColumnIndex, rangeFirstColumn)
            ' One array assignment writes the whole block in a single interop call, and Excel
            ' fills only the range's cells.
            cellRange.Value = tombstoneArray

            ' Color editable cells
            Dim editableRange = _worksheet.Range(rangeFirstRowIndex, rangeLastColumn)
            editableRange.Interior.Color = EditableCellColor

            ' Lock non editable columns
            LockColumns(FirstRowOrColumnIndexExcel, rangeLastColumnIndex, rangeLastColumnIndex - 1)
        End Sub

        Private Shared Function GetDestinationpathFromUser(application As MsExcel.Application) As String
            Dim fileDiag As Microsoft.Office.Core.FileDialog
            fileDiag = application.FileDialog(Microsoft.Office.Core.MsoFileDialogType.msoFileDialogSaveAs)
            Dim d = fileDiag
            d.AllowMultiSelect = False
            ' Suggests a default file name in the user's Documents folder.
            d.InitialFileName = IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.Personal), "TombstoneExport.xlsx")
            d.Title = Messages.PowerPoint.Tombstone.ImportExport.DatabaseExportChooseFileTitle
            ' Show returns 0 when the user cancels.
            If d.Show = 0 Then
                Return ""
            End If
            Dim filePath = CType(fileDiag.SelectedItems.Cast(Of Object)().ElementAtOrDefault(0), String)
            Return filePath
        End Function

        Public Shared Async Function ExportTombstonesAsync() As Task
            Using wrapper = New ApplicationLifetimeWrapper(True, False)
                Dim application = wrapper.Application
                ' ReactivateApp sits in the Finally, so it runs on cancellation or a failed load
                ' and always before saving.
                application.FocusExcelWindow

                Try
                    wrapper.DeactivateApp

                    CreateWorkBookAndWorkSheet(application)
                    ' The path is asked for only after the workbook exists, so a cancel can close
                    ' it.
                    SetExportPathOrThrow(application)

                    Await WriteContentAndFieldsNamesInFileAsync()
                    ProtectFile()
                Finally
                    wrapper.ReactivateApp
                End Try

                TrySaveWorkbook(wrapper)

                ' Reached only when saving succeeds; any earlier exception leaves the flag unset
                ' when the wrapper is disposed.
                wrapper.KeepCreatedApplication = True
            End Using
        End Function

        Private Shared Async Function WriteContentAndFieldsNamesInFileAsync() As Task
            Dim compositeContentProviderService = TombstoneServiceProvider.Instance.ContentProviderService
            Dim fields = Await compositeContentProviderService.GetOrderedFilterFieldsAsync()

            ' Headers are written before the search, so the file has its name and type rows even
            ' when no tombstones exist.
            WriteFieldsToExcelFile(fields)

            Dim tombstones = Await compositeContentProviderService.SearchAndFilterGetPreviewsAsync(
                New List(Of IFilter),
                "",
                Nothing,
                Nothing,
                True
            )

            ' With zero tombstones the last data row would compute to 2, so the write range would
            ' reach back into the type row.
            If tombstones.Any() Then ' There is tombstones in DB
                WriteTombstonesToExcelFile(fields, tombstones)
            End If
        End Function

    End Class
End Namespace
