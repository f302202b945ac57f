Imports System.IO
Imports LorviLin.Common
Imports LorviLin.Common.Config
Imports LorviLin.Common.Extensions
Imports LorviLin.Engine.Tools
Imports Excel = Microsoft.Office.Interop.Excel

Namespace LibraryV2.Publish.ExcelPublisher.Linking
''' <summary>
''' Checks the links a copy of the given sheets would keep, using a temporary workbook so the source
''' workbook is never saved or changed.
''' </summary>
Public Class ExternalLinksFinder
    Private ReadOnly Property Sheets As MsExcel.Sheets

    Private ReadOnly Property Application As MsExcel.Application
        Get
            Return Sheets.Application
        End Get
    End Property

    Public Sub New(sheets As MsExcel.Sheets)
        _Sheets = sheets
    End Sub

    Public Function CopyWouldContainExternalLinks() As Boolean
        Dim tempWorkbook As MsExcel.Workbook = Nothing
        Try
            tempWorkbook = ToolsExcel.AddXlsxWorkbook(Application)
            ' Copied after the last sheet of a new workbook, so link sources found there come from
            ' the copied sheets.
            Sheets.Copy(, tempWorkbook.Sheets.Item(tempWorkbook.Sheets.Count))
            Return Not WorkbookContainsExternalLinksEvenAfterReopen(tempWorkbook)
        Finally
            ' Runs even when the copy or check throws; the temporary workbook is closed without
            ' saving.
            TryClose(tempWorkbook)
        End Try
    End Function

    Private Function WorkbookContainsExternalLinksEvenAfterReopen(workbook As MsExcel.Workbook) As Boolean
        Dim externalLinksFinded = WorkbookContainsExternalLinks(workbook)
        If Not externalLinksFinded Then Return False

        ' Only workbooks with charts take the save-and-reopen round trip; otherwise links found in
        ' memory are the answer.
        If Not HasCharts(workbook) Then Return True

        'Chart seems to be broken after a SaveAs (HasExternalLinksAfterReopen will return True, for any chart), so save and reopen the file
        Return HasExternalLinksAfterReopen(workbook)
    End Function

    Private Function HasExternalLinksAfterReopen(workbook As MsExcel.Workbook) As Boolean
        Dim tempWorkbookFilename As FileInfo = FileSystem.CreateTempFileInfo(".xlsx", True)
        Try
            workbook.SaveAs(tempWorkbookFilename.FullName, Enums.XlFileFormat2007.xlOpenXMLWorkbook)
            workbook.Close()
            ' The variable now holds the reopened workbook, so Finally closes that one before
            ' deleting its file. UpdateLinks 3 updates external and remote references on open.
            workbook = Application.Workbooks.Open(tempWorkbookFilename.FullName,
                                                  3,
                                                  CorruptLoad:=MsExcel.XlCorruptLoad.xlNormalLoad)
            Return WorkbookContainsExternalLinks(workbook)
        Finally
            TryClose(workbook)
            tempWorkbookFilename.TrySaferDelete()
        End Try
    End Function

    Private Shared Function HasCharts(workbook As MsExcel.Workbook) As Boolean
        Dim charts = workbook.Charts
        If charts.Count > 0 Then Return True

        Dim worksheets = workbook.Worksheets
        For Each worksheet As MsExcel.Worksheet In worksheets 'Useless test (but does not hurt), js again with worksheet in the copied workbooj
            'This code has a link to a clipboard issue (the Count is not refreshed), see SheetExtensions.HasClipBoardIssueForCopy
            'In the scenario of this class, the workbook is already closed when the class is called: the workaround cannot be used
            Dim sheetCharts = worksheet.ChartObjects
            If sheetCharts.Count > 0 Then Return True
        Next
        Return False
    End Function

    Private Shared Function WorkbookContainsExternalLinks(workbook As MsExcel.Workbook) As Boolean
        ' LinkSources gives no array when there are no links; TryCast then yields Nothing, which
        ' counts as no links.
        Dim links As Array = TryCast(workbook.LinkSources(), Array)
        Return links IsNot Nothing AndAlso links.Length > 0
    End Function

    <DebuggerNonUserCode>
    Private Shared Sub TryClose(workbook As MsExcel.Workbook)
        Try
            If workbook Is Nothing Then Return
            workbook.Close(False)
        Catch 'Never fail on close
        End Try
    End Sub
End Class
End Namespace
