' Checks that a running Excel application is in a usable state before an action runs, and captures
' the selected range or chart. The Boolean flags choose which checks run. The constructor sets a
' default set of flags. PerformChecks runs the enabled checks in a fixed order and stops at the
' first failure. It then hands a message and the still-failing result to an ErrorMessageHandler,
' whose return value goes to the caller. ShowErrorMessage reports the failure in a dialog.
' DoNotShowErrorMessage passes the result back silently.
Imports LorviLin.Common.Language
Imports LorviLin.Engine.Tools
Imports LorviLin.Engine.Tools.Extensions

Friend Class ExcelEngineCheckList
    Implements IExcelEngineCheckList

    Friend Property CheckForPrintPreviewOff As Boolean Implements IExcelEngineCheckList.CheckForPrintPreviewOff
    Friend Property CheckForActiveWb As Boolean Implements IExcelEngineCheckList.CheckForActiveWb
    Friend Property CheckForNotEditMode As Boolean Implements IExcelEngineCheckList.CheckForNotEditMode
    Friend Property CheckForNotWkGroup As Boolean Implements IExcelEngineCheckList.CheckForNotWkGroup
    Friend Property CheckForProtectedSheet As Boolean Implements IExcelEngineCheckList.CheckForProtectedSheet
    Friend Property CheckForRangeSelected As Boolean Implements IExcelEngineCheckList.CheckForRangeSelected
    Friend Property CheckForChart As Boolean Implements IExcelEngineCheckList.CheckForChart
    Friend Property CheckForRangeOrChart As Boolean Implements IExcelEngineCheckList.CheckForRangeOrChart
    Friend Property CheckForActiveWbShared As Boolean Implements IExcelEngineCheckList.CheckForActiveWbShared
    ''' <summary>
    ''' With useDefaultChecks False the six state checks keep their Boolean default of False. The
    ''' range check always follows lookForRange, and both chart options always start off, so callers
    ''' set them afterwards.
    ''' </summary>
    Friend Sub New(ByVal useDefaultChecks As Boolean, lookForRange As Boolean)
        If useDefaultChecks Then
            CheckForPrintPreviewOff = True
            CheckForActiveWb = True
            CheckForNotEditMode = True
            CheckForNotWkGroup = True
            CheckForProtectedSheet = True
            CheckForActiveWbShared = True
        End If

        CheckForRangeSelected = lookForRange
        CheckForChart = False
        CheckForRangeOrChart = False
    End Sub

    ''' <summary>
    ''' Uses ShowErrorMessage as the handler, so the first failing check shows a critical dialog and
    ''' the caller gets CheckResult False.
    ''' </summary>
    Friend Shared Function PerformChecksShowingRelatedErrorMessage(ByVal app As Microsoft.Office.Interop.Excel.Application, checkList As IExcelEngineCheckList) As ExcelEngineCheckResult
        Return PerformChecks(app, checkList, AddressOf ShowErrorMessage)
    End Function

    ''' <summary>
    ''' Check order: modal form, active workbook (final, shared), sheet grouping, edit mode, sheet
    ''' protection, option conflicts, then selection. Each failing check returns at once, so later
    ''' checks never run.
    ''' </summary>
    Public Shared Function PerformChecks(ByVal app As Microsoft.Office.Interop.Excel.Application, ByVal checkList As IExcelEngineCheckList,
                                         ByVal getCheckResult As ErrorMessageHandler) As ExcelEngineCheckResult

        Dim appExcel = app


        ' Starts as a failure so that every early return reports False unless the handler changes
        ' it.
        Dim toReturn As New ExcelEngineCheckResult(False)
        Dim appEditingState As Boolean
        If checkList.CheckForPrintPreviewOff Then
            'check  modal form displayed 
            'use screen updating to check modal form opened 
            Try
                ' Writing ScreenUpdating throws while a modal form is open. Writing back the value
                ' just read leaves the setting unchanged when the write succeeds.
                appEditingState = appExcel.ScreenUpdating
                appExcel.ScreenUpdating = False
                appExcel.ScreenUpdating = appEditingState
            Catch
                Return getCheckResult(Messages.Instance.Excel.ModalFormDisplayed, toReturn)

            End Try

        End If


        If checkList.CheckForActiveWb Then
            Dim wbP = appExcel.ActiveWorkbook
            'check   workbook 
            If wbP Is Nothing Then
                ' With no active workbook but an active protected view window, the user is asked
                ' to leave protected view rather than told that a workbook is missing.
                If appExcel.ActiveProtectedViewWindow Is Nothing Then ' message not show if we are in protected view
                    Return getCheckResult(Messages.Instance.Excel.WbMissing, toReturn)
                Else
                    Return getCheckResult(Messages.Instance.Excel.LeaveProtectedView, toReturn)
                End If

            End If

            If wbP.Final Then
                Return getCheckResult(Messages.Instance.Excel.LeaveFinalView, toReturn)
            End If

            ' The shared-workbook check sits inside the active-workbook block, so it has no effect
            ' when CheckForActiveWb is False.
            If checkList.CheckForActiveWbShared Then
                If wbP.MultiUserEditing = True Then
                    Return getCheckResult(Messages.Instance.Excel.WbIsShared, toReturn)
                End If
            End If

        End If

        'check not worgroup count >1

        Dim winP As Microsoft.Office.Interop.Excel.Window
        If checkList.CheckForNotWkGroup Then
            winP = appExcel.ActiveWindow

            ' More than one selected sheet in the active window means sheets are grouped. AndAlso
            ' reads the selected-sheet count only when at least one workbook is open.
            If appExcel.Workbooks.Count > 0 AndAlso winP.GetSelectedSheetsCount > 1 Then
                Return getCheckResult(Messages.Instance.Excel.CloseWorkGroup, toReturn)
            End If
        End If
        'check excel is not in edit mode
        If checkList.CheckForNotEditMode AndAlso ToolsExcel.ApplicationState.ExcelIsInEditMode(appExcel, False) Then
            ' Reached only when CheckForNotEditMode is set and ToolsExcel reports edit mode;
            ' AndAlso skips that query otherwise.
            Return getCheckResult(Messages.Instance.Excel.ExcelInEditMode, toReturn)
        End If

        If checkList.CheckForProtectedSheet Then
            Dim wsP = appExcel.ActiveSheet
            'check ws protected
            If wsP.ProtectContents AndAlso Not wsP.ProtectionMode Then
                Return getCheckResult(Messages.Instance.Excel.WsProtected, toReturn)
            End If
        End If

        ' The option conflicts are checked after the state checks, so a bad combination throws
        ' only once those checks pass, and it bypasses the handler.
        If checkList.CheckForRangeSelected AndAlso checkList.CheckForChart Then
            Throw New Exception("incompatible options, you need to select one or the other. If you want both, please use checkList.CheckForRangeOrChart instead")
        End If

        If checkList.CheckForRangeOrChart AndAlso (checkList.CheckForRangeSelected OrElse checkList.CheckForChart) Then
            Throw New Exception("incompatible options, you need to select one or the other. If you want both, please use checkList.CheckForRangeOrChart instead")
        End If


        If checkList.CheckForRangeSelected Then
            If TypeOf (appExcel.Selection) Is Microsoft.Office.Interop.Excel.Range Then
                toReturn.RangeSelected = appExcel.Selection
            Else
                ' A non-range selection, such as a shape, returns failure without calling the
                ' handler, so no message appears even with ShowErrorMessage.
                toReturn.CheckResult = False
                Return toReturn
            End If
        End If

        If checkList.CheckForChart Then
            Dim chartP = appExcel.ActiveChart
            If chartP Is Nothing Then
                Return getCheckResult(Messages.Instance.Excel.AChartMustBeSelected, toReturn)
            End If
            toReturn.ChartSelected = chartP
        End If

        ' A range is preferred. For example, with a cell selected, RangeSelected is filled and
        ' ChartSelected stays Nothing.
        If checkList.CheckForRangeOrChart Then
            If TypeOf (appExcel.Selection) Is Microsoft.Office.Interop.Excel.Range Then
                toReturn.RangeSelected = appExcel.Selection
            ElseIf appExcel.ActiveChart IsNot Nothing Then ' ActiveChart returns nothing when selection is in a cell and there is no selected chart object (chart or sparkline or images)
                toReturn.ChartSelected = appExcel.ActiveChart
            Else
                Return getCheckResult(Messages.Instance.Excel.RangeOrChartMustBeSelected, toReturn)
            End If
        End If

        ' Reached only when every enabled check passed.
        toReturn.CheckResult = True
        Return toReturn
    End Function

    ''' <summary>
    ''' Runs this instance's flags against Engine.Excel.Application with dialogs, and keeps only the
    ''' pass/fail flag.
    ''' </summary>
    Public Function PerformChecks() As Boolean Implements IExcelEngineCheckList.PerformChecks
        Return PerformChecksShowingRelatedErrorMessage(Engine.Excel.Application, Me).CheckResult
    End Function

    ''' <summary>
    ''' Receives the message text and the current result; PerformChecks returns whatever the handler
    ''' returns.
    ''' </summary>
    Public Delegate Function ErrorMessageHandler(ByVal message As String, ByVal res As ExcelEngineCheckResult) As ExcelEngineCheckResult

    ''' <summary>
    ''' The structure arrives by value, so the changed copy must be returned for CheckResult False
    ''' to reach the caller.
    ''' </summary>
    Public Shared Function ShowErrorMessage(ByVal messageContent As String, ByVal res As ExcelEngineCheckResult) As ExcelEngineCheckResult
        Common.UserDialog.ShowMsgBox(messageContent, MsgBoxStyle.Critical + MsgBoxStyle.Question + MsgBoxStyle.MsgBoxSetForeground,
                                     Messages.Instance.Common.TitleActionImpossible)
        res.CheckResult = False
        Return res
    End Function

    ''' <summary>
    ''' Returns the result unchanged; from PerformChecks it is still False, so the failure is
    ''' reported without a message.
    ''' </summary>
    Public Shared Function DoNotShowErrorMessage(ByVal unused As String, ByVal res As ExcelEngineCheckResult) As ExcelEngineCheckResult
        Return res
    End Function


End Class
