Imports LorviLin.Common
Imports LorviLin.Common.Extensions
Imports LorviLin.Common.PathAndNameValidation
Imports LorviLin.Common.UserDialog
Imports LorviLin.Engine.Tools
Imports LorviLin.Engine.Tools.Extensions
Imports Excel = Microsoft.Office.Interop.Excel

Namespace LibraryV2.Publish.ExcelPublisher
Public Class SelectionManager
    Private Const MaxSheetsToPublish As Integer = 200

    ''' <summary>
    ''' Order matters: the name, protection and count checks throw before the link check, which
    ''' copies the sheets. Blocking throws ImpossibleActionMessageException; cancelling the warning
    ''' throws CancelActionException.
    ''' </summary>
    Public Shared Function GetSheetsToPublishOrNothing() As MsExcel.Sheets
        Dim sheets = GetSelectedSheets()
        ThrowIfFileNameContainsForbiddenCharacters(sheets)
        ThrowIfSomeSheetsAreProtected(sheets)
        ThrowIfTooManySheetsToPublish(sheets)
        WarnIfExternalLinksWouldExist(sheets)
        Return sheets
    End Function

    Private Shared Sub ThrowIfFileNameContainsForbiddenCharacters(selectedSheets As MsExcel.Sheets)
        ' Only the active workbook's file name with extension is validated, not sheet names.
        Dim fileName = selectedSheets.Application.ActiveWorkbook.FullName.ToStructuredPath.FileOrFolderName 'Workbook name with extension
        Dim result = New FileSystemNameValidator().ValidateForExcelInvalidCharacters(fileName)
        If result.IsValid Then Exit Sub

        Throw New Exceptions.ImpossibleActionMessageException(result.BuildErrorMessage)
    End Sub

    Private Shared Sub WarnIfExternalLinksWouldExist(selectedSheets As MsExcel.Sheets)
        Dim externalLinksFinder As New Linking.ExternalLinksFinder(selectedSheets)

        'Broken name can prevent to have an error (but should not, see bug #129387
        DeleteBrokenNames(selectedSheets)

        If externalLinksFinder.CopyWouldContainExternalLinks Then Exit Sub

        Dim dialog = ShowMsgBox(Language.Messages.LibraryV2.Publish.SomeLinksExist,
                                MsgBoxStyle.OkCancel Or MsgBoxStyle.Critical Or MsgBoxStyle.Question Or MsgBoxStyle.MsgBoxSetForeground,
                                Language.Messages.Instance.Common.TitleWarning)
        ' OK continues publishing with the links kept; only Cancel stops it.
        If dialog = MsgBoxResult.Cancel Then Throw New Exceptions.CancelActionException
    End Sub

    Private Shared Function GetSelectedSheets() As MsExcel.Sheets
        Dim application As MsExcel.Application = Engine.Excel.Application
        Dim window As MsExcel.Window = application.ActiveWindow
        GetSelectedSheets = window.SelectedSheets
    End Function

    Private Shared Sub DeleteBrokenNames(sheets As MsExcel.Sheets)
        Dim workbook As MsExcel.Workbook = sheets.ParentWorkbook
        For Each objName As MsExcel.Name In workbook.SaferNamesForIteration
            If ToolsExcel.IsValidAfterSheetMoved(objName) Then Continue For
            objName.TryDelete()
        Next
    End Sub

    Private Shared Sub ThrowIfSomeSheetsAreProtected(sheets As MsExcel.Sheets)
        ' Protection is checked on both worksheets and chart sheets in the selection.
        Dim worksheets = sheets.WorksheetsAndCharts()
        If worksheets.Any(Function(sheet) sheet.IsProtected) Then
            Throw New Exceptions.ImpossibleActionMessageException(Language.Messages.LibraryV2.Publish.SomeSheetsAreProtected)
        End If
    End Sub

    Public Shared Sub ThrowIfTooManySheetsToPublish(sheets As MsExcel.Sheets)
        ' Limit is 200, so selecting 201 sheets blocks publishing; the message shows the limit.
        If sheets.Count > MaxSheetsToPublish Then
            'Some impacts (not sure), but may be a security issue: no risk of a crash, but may be a risk to lock Excel.
            'Some issues may occurs (Excel dialog to let blinking), if the number of sheet is really too high
            'It can lock the core from PivotTable threads (but we still prefer to protect this unique case, not all issue)
            Throw New Exceptions.ImpossibleActionMessageException(String.Format(Language.Messages.LibraryV2.Publish.CannotPublishMoreThanXItems, MaxSheetsToPublish))
        End If
    End Sub
End Class
End Namespace
