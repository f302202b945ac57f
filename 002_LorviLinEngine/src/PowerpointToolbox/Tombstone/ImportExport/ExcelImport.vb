' Imports tombstones from an Excel workbook the user picks into the tombstone content service.
' ImportTombstones drives the flow: it picks the file through PowerPoint's dialog, opens or reuses
' the workbook in Excel, and checks the header row against the database fields. It then turns each
' data row into an InsertOrUpdateTombstone and saves them all in one call. On the first sheet, row
' 1 holds field names and row 2 holds field type names. Column 1 of each data row holds the ID and
' column 2 the database name. Failures reach the caller as ImportExportException.
Imports Microsoft.Office.Interop
Imports LorviLin.Common.Language
Imports LorviLin.Common.Logging
Imports LorviLin.Common.Extensions
Imports LorviLin.ContentRepository.Tombstone.TombstoneModel
Imports LorviLin.ContentRepository.Tombstone.Services
Imports LorviLin.Common.Helpers
Imports LorviLin.Engine.Tools
Imports LorviLin.Engine.Tools.Excel
Imports LorviLin.Engine.Tools.Extensions
Imports LorviLin.SQLiteWrapper
Imports LorviLin.ContentRepository.FilteringModel

Namespace PowerpointToolbox.Tombstone.ImportExport
    Public Class ExcelImport

        Private Const IDColumnName As String = "ID"
        Private Const CreationDate As String = "CreationDate"
        Private Const LastModificationDate As String = "LastModificationDate"
        ''' <summary>
        ''' Columns with these names are dropped from the header comparison and never copied into a
        ''' tombstone's values.
        ''' </summary>
        Private Shared ReadOnly TechnicalFields As String() = {IDColumnName, CreationDate, LastModificationDate}

        ''' <summary>
        ''' Returns the first selected path, or Nothing when the dialog is cancelled, because
        ''' ElementAtOrDefault(0) yields Nothing on an empty selection.
        ''' </summary>
        Private Shared Function GetFileOrNothing() As String
            With Engine.PowerPoint.Application
                With .FileDialog(Microsoft.Office.Core.MsoFileDialogType.msoFileDialogOpen)
                    .Filters.Clear()
                    .Filters.Add("Excel", "*.xlsx, *.xlsm")
                    .Title = Messages.PowerPoint.Tombstone.ImportExport.DatabaseImportChooseFileTitle
                    .Show()
                    Dim selectedObjects = .SelectedItems
                    Dim selectedObject = selectedObjects.Cast(Of Object).ElementAtOrDefault(0)
                    Return selectedObject
                End With
            End With
        End Function

        ''' <summary>
        ''' Reuses a workbook Excel already has open under the same file name and full path;
        ''' otherwise opens the file. closeWorkbookWhenOver is set to True only when this method
        ''' opened it, so the caller leaves a workbook the user already had open alone.
        ''' </summary>
        Private Shared Function OpenWorkbookAndFocusExcel(application As Microsoft.Office.Interop.Excel.Application, fileFullPath As String, ByRef closeWorkbookWhenOver As Boolean) As Microsoft.Office.Interop.Excel.Workbook
            Dim workbooks = application.Workbooks
            Dim fileName = System.IO.Path.GetFileName(fileFullPath)
            Dim workbook As Microsoft.Office.Interop.Excel.Workbook

            Try
                ' Workbooks.Item throws when no open workbook has this name, which sends control
                ' to the Catch and to Open.
                workbook = workbooks.Item(fileName)

                If workbook.FullName <> fileFullPath Then
                    ' This throw sits inside the outer Try, so a same-name workbook from another
                    ' folder is also handled by the Catch, which then tries Open on the requested
                    ' path.
                    Throw New ImportExportException(Messages.PowerPoint.Tombstone.ImportExport.ImportOpenFileError)
                End If
            Catch
                Try
                    workbook = workbooks.Open(fileFullPath)
                    closeWorkbookWhenOver = True
                Catch ex As Exception
                    Throw New ImportExportException(Messages.PowerPoint.Tombstone.ImportExport.ImportOpenFileError, ex)
                End Try
            End Try

            Return workbook
        End Function

        ''' <summary>
        ''' Reads the header row of the first sheet, left to right, up to the last cell of the
        ''' filled run that starts at A1. A blank header cell ends the list: with A1:C1 filled and
        ''' D1 empty, lastColumn is 3.
        ''' </summary>
        Private Shared Function GetColumnNames(workbook As Microsoft.Office.Interop.Excel.Workbook) As List(Of String)
            Dim columnNames As New List(Of String)

            With DirectCast(workbook.Worksheets.Item(1), Microsoft.Office.Interop.Excel.Worksheet)
                With .Cells
                    Dim lastColumn As Integer = DirectCast(.Item(1, 1), Microsoft.Office.Interop.Excel.Range).End(Microsoft.Office.Interop.Excel.XlDirection.xlToRight).Column
                    For column As Integer = 1 To lastColumn
                        ' Text gives the displayed cell text, so headers are compared exactly as
                        ' shown in Excel.
                        Dim value As Object = DirectCast(.Item(1, column), Microsoft.Office.Interop.Excel.Range).Text
                        columnNames.Add(DirectCast(value, String))
                    Next
                    Return columnNames
                End With
            End With

        End Function

        ''' <summary>
        ''' The ID check comes first, so a file that doesn't start with an ID column gets the
        ''' invalid-file message, not the incompatible-fields one.
        ''' </summary>
        Private Shared Sub ThrowIfFileContentCannotBeInterpreted(columnNames As List(Of String), databaseFields As List(Of IField))
            If (Not ColumnNamesAreValid(columnNames)) Then
                Log.Error("Column Names are not valid")
                Throw New ImportExportException(Messages.PowerPoint.Tombstone.ImportExport.ExcelImportInvalidFileFields)
            ElseIf (Not ColumnNamesMatchDatabaseFields(columnNames, databaseFields)) Then
                Log.Error("Columns Names are not compatible with Tombstone Database")
                Throw New ImportExportException(Messages.PowerPoint.Tombstone.ImportExport.ExcelImportFieldsAreIncompatible)
            End If
        End Sub

        ''' <summary>
        ''' The first header must be exactly "ID" (case-sensitive). The list is never empty here,
        ''' since GetColumnNames always reads at least column 1.
        ''' </summary>
        Friend Shared Function ColumnNamesAreValid(fileFields As List(Of String)) As Boolean
            Return fileFields.First() = IDColumnName
        End Function

        ''' <summary>
        ''' Both sides drop technical fields before comparing. Database fields are filtered on Name
        ''' but compared by FriendlyName. The count check catches duplicates that the set-based
        ''' Except calls hide. For example, file {ID, Title, Title} against database {Title, Client}
        ''' gives equal counts, but {Client} remains after Except, so the result is False.
        ''' </summary>
        Friend Shared Function ColumnNamesMatchDatabaseFields(fileFields As List(Of String), databaseFields As List(Of IField)) As Boolean
            fileFields = fileFields.Where(Function(fieldName) Not TechnicalFields.Contains(fieldName)).ToList()

            Dim databaseFieldsNames As List(Of String) = databaseFields.Where(Function(field) Not TechnicalFields.Contains(field.Name)).Select(Function(field) field.FriendlyName).ToList()

            Return databaseFieldsNames.Count = fileFields.Count AndAlso
                    Not databaseFieldsNames.Except(fileFields).Any AndAlso
                    Not fileFields.Except(databaseFieldsNames).Any
        End Function

        ''' <summary>
        ''' Reads the used range into one array with a single Value call and walks it. The array
        ''' from Range.Value is 1-based, so rows 1 and 2 are the name and type rows and data starts
        ''' at row 3.
        ''' </summary>
        Private Shared Function GetTombstones(workbook As Microsoft.Office.Interop.Excel.Workbook, fileFieldCount As Integer, databaseFields As List(Of IField)) As List(Of InsertOrUpdateTombstone)
            Dim tombstones As New List(Of InsertOrUpdateTombstone)

            With DirectCast(workbook.Worksheets.Item(1), Microsoft.Office.Interop.Excel.Worksheet)
                With .ApproximateUsedRangeWithData()
                    Dim allValues As Object(,) = .Value()
                    For row As Integer = 3 To allValues.GetLength(0)
                        Dim tombstone As InsertOrUpdateTombstone = GetTombstone(allValues, row, fileFieldCount, databaseFields)
                        ' Reading stops at the first row with no content, so rows below a blank
                        ' row are never imported.
                        If tombstone Is Nothing Then
                            Exit For
                        End If
                        tombstones.Add(tombstone)
                    Next
                End With
            End With

            Return tombstones
        End Function

        ''' <summary>
        ''' Builds one tombstone from a data row. Each value is keyed by the field's per-database
        ''' name, which is taken from the row's database name. Throws when the database is not
        ''' editable, or when a cell is filled for a field that doesn't exist on that database.
        ''' </summary>
        Private Shared Function GetTombstone(allValues As Object(,), row As Integer, fileFieldCount As Integer, databaseFields As List(Of IField)) As InsertOrUpdateTombstone
            Dim values As New Dictionary(Of String, Object)
            Dim id = GetRowID(allValues, row)
            Dim databaseName = GetRowDatabaseName(allValues, row)
            If (Not TombstoneServiceProvider.Instance.ContentProviderService.GetEditableServiceNames().Contains(databaseName)) Then
                Throw New ImportExportException(String.Format(Messages.Instance.Tombstone.ImportUnknownDatabaseExcel, row, databaseName))
            End If
            Dim textInDynamicField = False


            ' Loops from column 2 so the ID column is not read as a field; fileFieldCount equals
            ' the header count, so every header column is visited.
            For column As Integer = 2 To fileFieldCount
                Dim field As IField = GetDataBaseField(allValues, databaseFields, column)
                Dim value As Object = allValues(row, column)
                If TechnicalFields.Contains(field.Name) Then
                    Continue For
                ElseIf Not field.Databases.Contains(databaseName) Then
                    If value IsNot Nothing Then
                        Throw New ImportExportException(String.Format(Messages.Instance.Tombstone.ImportFieldDoesNotExistOnDatabaseExcel, row, field.Name, databaseName))
                    End If
                Else
                    Try
                        Validate(field.Type, value)
                    Catch ex As Exception
                        ' The column letter is included so the message points to the cell as Excel
                        ' shows it, e.g. column 3 gives "C".
                        Dim columnName = Excel.Tools.ExcelAddressHelper.IndexToColumn(column)

                        Dim exceptionMessage = String.Format(Messages.PowerPoint.Tombstone.ImportExport.ExcelImportGenericError, row, column, columnName, ex.Message)

                        Log.Fatal(exceptionMessage)

                        Throw New ImportExportException(exceptionMessage, ex)
                    End Try

                    If HasFilledDynamicType(field.Type, value) Then
                        textInDynamicField = True
                    End If

                    values.Add(field.FieldNames.Item(databaseName), value)
                End If
            Next

            ' A row whose stored values are all Nothing or empty text counts as blank, even if it
            ' carries an ID. Returning Nothing here ends GetTombstones' loop.
            If values.Values.All(Function(value) String.IsNullOrEmpty(value?.ToString)) Then
                Return Nothing
            ElseIf (id IsNot Nothing) OrElse textInDynamicField Then
                Return New InsertOrUpdateTombstone(id, databaseName, values, Nothing, Nothing)
            Else
                Return New InsertOrUpdateTombstone(id, databaseName, values, TombstoneToolBox.NoShape, TombstoneToolBox.NoShapeThumbnail)
            End If
        End Function

        ''' <summary>
        ''' Finds the database field for a column from its header name (row 1) and type name (row
        ''' 2). Enum.Parse throws on a type name that is not a FieldType member. It first tries the
        ''' default field comparer, then falls back to matching Name against the FieldID's
        ''' FriendlyName with the same type; Single throws if that fallback finds zero or several
        ''' fields.
        ''' </summary>
        Private Shared Function GetDataBaseField(allValues As Object(,), databaseFields As List(Of IField), column As Integer) As IField
            Dim fieldName = DirectCast(allValues.GetValue(1, column), String)
            Dim fieldTypeString = DirectCast(allValues.GetValue(2, column), String)
            Dim fieldType = CType([Enum].Parse(GetType(FieldType), fieldTypeString), FieldType)
            Dim fieldId As FieldID = New FieldID(fieldName, fieldType)

            Dim field As IField = databaseFields.SingleOrDefault(Function(f) Comparers.DefaultFieldComparer.Equals(f, fieldId))

            Return If(field, databaseFields.Single(Function(f) f.Name = fieldId.FriendlyName AndAlso f.Type = fieldId.Type))
        End Function

        Private Shared Function GetRowDatabaseName(allValues As Object(,), row As Integer) As String
            Dim databaseName = CStr(allValues(row, 2))

            Return databaseName
        End Function

        ''' <summary>
        ''' Excel gives numeric cells as Double, so the ID is read as Double? and narrowed to Long?
        ''' on return. An empty cell yields Nothing, and a text ID fails the DirectCast.
        ''' </summary>
        Private Shared Function GetRowID(allValues As Object(,), row As Integer) As Long?
            Dim idString = DirectCast(allValues(row, 1), Double?)

            Return idString
        End Function

        ''' <summary>
        ''' Normalises value in place according to the field type. Nothing passes through unchanged.
        ''' An unsupported type throws, and GetTombstone turns that into a message with the row and
        ''' column.
        ''' </summary>
        Private Shared Sub Validate(ByVal type As FieldType, ByRef value As Object)
            If value Is Nothing Then
                Exit Sub
            End If

            Select Case type
                Case FieldType.Boolean
                    value = GetValidBooleanOrThrow(value)

                Case FieldType.Date
                    value = GetValidDateOrThrow(value)

                Case FieldType.Double
                    value = GetValidDoubleOrThrow(value)

                Case FieldType.ConstrainedText, FieldType.Text
                    value = value.ToString()

                Case FieldType.ImagePath
                    value = GetValidPathOrThrow(value)

                Case Else
                    Throw New System.ComponentModel.InvalidEnumArgumentException(Messages.PowerPoint.Tombstone.ImportExport.ExcelImportUnknownFieldType)
            End Select
        End Sub

        ''' <summary>
        ''' Only an ImagePath that is still non-Nothing after Validate counts. Whitespace paths have
        ''' already become Nothing, so they do not count.
        ''' </summary>
        Private Shared Function HasFilledDynamicType(fieldType As FieldType, value As Object) As Boolean
            Return (fieldType = FieldType.ImagePath) AndAlso (value IsNot Nothing)
        End Function

        ''' <summary>
        ''' Accepts a string that forms a valid structured path or an http/https address. Blank or
        ''' whitespace text becomes Nothing.
        ''' </summary>
        Private Shared Function GetValidPathOrThrow(value As Object) As String
            Dim pathAsString As String = value.ToString()

            If String.IsNullOrWhiteSpace(pathAsString) Then
                Return Nothing
            ElseIf pathAsString.ToStructuredPath().IsValid OrElse PathHelper.IsHttpOrHttps(pathAsString) Then
                Return CType(pathAsString, String)
            Else
                Throw New ArgumentException(String.Format(Messages.PowerPoint.Tombstone.ImportExport.ExcelImportInvalidPath, value))
            End If
        End Function

        ''' <summary>
        ''' Only real numeric cells, which Excel gives as Double, are accepted. A number typed as
        ''' text arrives as a String and is rejected. Blank text becomes Nothing.
        ''' </summary>
        Private Shared Function GetValidDoubleOrThrow(value As Object) As Double?
            If String.IsNullOrWhiteSpace(value.ToString()) Then
                Return Nothing
            ElseIf TypeOf value Is Double Then
                Return DirectCast(value, Double?)
            Else
                Throw New ArgumentException(String.Format(Messages.PowerPoint.Tombstone.ImportExport.ExcelImportInvalidNumber, value))
            End If
        End Function

        ''' <summary>
        ''' Range.Value returns date-formatted cells as Date, so only those pass. A date typed as
        ''' plain text is rejected.
        ''' </summary>
        Private Shared Function GetValidDateOrThrow(value As Object) As Date?
            If String.IsNullOrWhiteSpace(value.ToString()) Then
                Return Nothing
            ElseIf TypeOf value Is Date Then
                Return DirectCast(value, Date?)
            Else
                Throw New ArgumentException(String.Format(Messages.PowerPoint.Tombstone.ImportExport.ExcelImportInvalidDate, value))
            End If
        End Function

        ''' <summary>
        ''' Matches trimmed text case-insensitively against English and French tokens. "  Oui "
        ''' gives True, and a numeric cell 0 gives "0", which is False. A native Excel TRUE cell
        ''' arrives as Boolean, and its text "True" matches.
        ''' </summary>
        Private Shared Function GetValidBooleanOrThrow(value As Object) As Boolean?
            Dim FalseValues As String() = {"0", "no", "false", "non", "faux"}
            Dim TrueValues As String() = {"1", "yes", "true", "oui", "vrai"}
            Dim InputString As String = Trim(value.ToString())

            If InputString = "" Then
                Return Nothing
            ElseIf FalseValues.Contains(InputString, StringComparer.OrdinalIgnoreCase) Then
                Return False
            ElseIf TrueValues.Contains(InputString, StringComparer.OrdinalIgnoreCase) Then
                Return True
            Else
                ' Lists every accepted token in the error, false tokens first, so the user sees
                ' what the cell may contain.
                Dim ConcatenatedValues As String = String.Join(",", FalseValues.Union(TrueValues))
                Throw New ArgumentException(String.Format(Messages.PowerPoint.Tombstone.ImportExport.ExcelImportInvalidTrueFalse, value, ConcatenatedValues))
            End If
        End Function

        ''' <summary>
        ''' Entry point. Cancelling the file dialog raises an ImportExportException without a
        ''' message.
        ''' </summary>
        Public Shared Async Function ImportTombstones() As Task
            Dim filePath = GetFileOrNothing()
            If String.IsNullOrWhiteSpace(filePath) Then
                Log.Info("Save Or Update Tombstones canceled")
                Throw New ImportExportException()
            End If
            Using excelApp As New ApplicationLifetimeWrapper(True, False)
                Dim application = excelApp.Application
                application.FocusExcelWindow()

                Dim closeWorkbookWhenOver As Boolean = False
                Dim workbook = OpenWorkbookAndFocusExcel(application, filePath, closeWorkbookWhenOver)
                Try
                    excelApp.DeactivateApp()
                    Dim columnNames = GetColumnNames(workbook)
                    ' The field list comes from the export side of the content service, the same
                    ' fields used to compare headers and to resolve each column.
                    Dim databaseFields As List(Of IField) = Await DirectCast(TombstoneServiceProvider.Instance.ContentProviderService, LorviLin.ContentRepository.Tombstone.Services.IContentProviderExportService).GetOrderedFilterFieldsAsync()
                    ThrowIfFileContentCannotBeInterpreted(columnNames, databaseFields)
                    ' The header count bounds the columns read in every data row, so cells to the
                    ' right of the headers are ignored.
                    Dim tombstones As List(Of InsertOrUpdateTombstone) = GetTombstones(workbook, columnNames.Count, databaseFields)
                    Await TrySaveNewTombstones(tombstones)
                    Log.Info("Save Or Update Tombstones succeeded")
                    If (workbook IsNot Nothing) AndAlso (closeWorkbookWhenOver) Then
                        DirectCast(workbook, Microsoft.Office.Interop.Excel._Workbook).Close()
                    End If
                Finally
                    ' ReactivateApp runs in Finally, so Excel is reactivated after DeactivateApp
                    ' even when validation or saving throws.
                    excelApp.ReactivateApp()
                End Try
            End Using
        End Function

        ''' <summary>
        ''' Saves every tombstone in one call. Unknown-ID and missing-required-field errors are
        ''' passed on with their Excel-oriented message. Any other failure becomes the generic
        ''' import-failed message, and the original exception is kept as the inner exception.
        ''' </summary>
        Private Shared Async Function TrySaveNewTombstones(tombstones As List(Of InsertOrUpdateTombstone)) As Task
            Try
                Await TombstoneServiceProvider.Instance.ContentProviderService.InsertOrUpdateTombstonesAsync(tombstones)
            Catch ex As SQLiteWrapper.UnknownIDException
                Log.Fatal(ex.MessageWithRespectToExcel)
                Throw New ImportExportException(ex.MessageWithRespectToExcel, ex)
            Catch ex As LorviLin.ContentRepository.Tombstone.MissingRequiredFieldsException
                Log.Fatal(ex.MessageWithRespectToExcel)
                Throw New ImportExportException(ex.MessageWithRespectToExcel, ex)
            Catch ex As Exception
                Log.Fatal("Save Or Update Tombstones failed", ex)
                Throw New ImportExportException(Messages.PowerPoint.Tombstone.ImportExport.ImportFailed, ex)
            End Try
        End Function

    End Class
End Namespace
