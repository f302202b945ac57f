' Protects the active workbook with a fixed password and then protects each worksheet with its own
' password. Each worksheet's allowances are looked up by sheet name in WorksheetsProtections.
' Unlock removes both levels using the same two passwords.
Imports Excel = Microsoft.Office.Interop.Excel

Namespace ExcelToolbox.IntegratorTools
    Public Class LockerUnlocker

        Private Const WorkbookPassword = "<WORKBOOK_PASSWORD>"
        Private Const WorksheetPassword = "<WORKSHEET_PASSWORD>"

        ''' <summary>
        ''' Each field defaults to False, so a freshly created value allows nothing.
        ''' </summary>
        Private Structure Protection
            Dim AllowFormattingCells As Boolean
            Dim AllowFormattingColumns As Boolean
            Dim AllowFormattingRows As Boolean
            Dim AllowDrawingObjects As Boolean
        End Structure

        ''' <summary>
        ''' Keys must match sheet names exactly, since the default string comparer is
        ''' case-sensitive. For example, "Smart Format" maps to an all-False entry, which gives the
        ''' same settings as an unlisted sheet.
        ''' </summary>
        Private Shared ReadOnly WorksheetsProtections As New Dictionary(Of String, Protection) From {
            {"Summary", New Protection() With {
                .AllowFormattingCells = True}},
            {
                "Chart Format", New Protection() With {
                    .AllowDrawingObjects = True}
            }, {"Line Styles", New Protection() With {
                .AllowFormattingCells = True}},
            {"Number Formats", New Protection() With {
                .AllowFormattingCells = True,
                .AllowFormattingColumns = True}},
            {"Smart Format", New Protection()},
            {"Background & Borders", New Protection() With {
                .AllowFormattingCells = True}},
            {"Backgrounds, Borders & Fonts", New Protection() With {
                .AllowFormattingCells = True}},
            {"Smart Print", New Protection() With {
                .AllowFormattingColumns = True,
                .AllowFormattingRows = True}}
        }

        Private Shared ReadOnly Property ActiveWorkbook As MsExcel.Workbook
            Get
                Return Engine.Excel.Application.ActiveWorkbook
            End Get
        End Property

        ''' <summary>
        '''     Lock Workbook Structure and Windows
        ''' </summary>
        Public Shared Sub Lock()
            ActiveWorkbook.Protect(WorkbookPassword)
            ' Only Worksheets are enumerated, so chart sheets are covered only by the
            ' workbook-level protection.
            For Each ws As MsExcel.Worksheet In ActiveWorkbook.Worksheets
                Lock(ws)
            Next
        End Sub

        Private Shared Sub Lock(worksheet As MsExcel.Worksheet)
            Lock(worksheet, GetProtection(worksheet))
        End Sub

        ''' <summary>
        ''' When the sheet name is not a key, protection keeps its default all-False value, so the
        ''' sheet gets the strictest settings.
        ''' </summary>
        Private Shared Function GetProtection(worksheet As MsExcel.Worksheet) As Protection
            Dim protection As New Protection
            WorksheetsProtections.TryGetValue(worksheet.Name, protection)
            Return protection
        End Function

        Private Shared Sub Lock(worksheet As MsExcel.Worksheet, ByVal protection As Protection)
            ' DrawingObjects is the inverse of AllowDrawingObjects, so shapes stay editable only
            ' on sheets that allow it. UserInterfaceOnly:=True blocks the user but lets code keep
            ' changing the sheet.
            worksheet.Protect(WorksheetPassword, DrawingObjects:=Not protection.AllowDrawingObjects, UserInterfaceOnly:=True, AllowFormattingCells:=protection.AllowFormattingCells, AllowFormattingColumns:=protection.AllowFormattingColumns, AllowFormattingRows:=protection.AllowFormattingRows)
        End Sub

        ''' <summary>
        '''     Unprotect the workbook and its worksheets
        ''' </summary>
        Public Shared Sub Unlock()
            ' The workbook is unprotected before its sheets, mirroring the order used in Lock.
            ActiveWorkbook.Unprotect(WorkbookPassword)
            For Each ws As MsExcel.Worksheet In ActiveWorkbook.Worksheets
                ws.Unprotect(WorksheetPassword)
            Next

        End Sub
    End Class
End Namespace
