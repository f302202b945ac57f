Imports System.Windows.Forms
Imports Excel = Microsoft.Office.Interop.Excel
Imports LorviLin.Common.Logging

Namespace ImportExcel.DirtyIndicator
    ''' <summary>
    ''' Ensures proper application of Excel dirty indicator.
    ''' Ensures that refresh and edit indicators won't be shown simultaneously.
    ''' Ensures that such indicators won't be "stuck" on the sheet.
    ''' </summary>
    ''' <typeparam name="TFactory">A legit <see cref="IExcelIndicatorFactory"/></typeparam>
    Partial Public Class ExcelIndicatorHandler(Of TFactory As {IExcelIndicatorFactory, New})
        Private Shared ReadOnly Property Application As MsExcel.Application
            Get
                Return Engine.Excel.Application
            End Get
        End Property

        ''' <summary>
        ''' Shared fields exist once per closed generic type, so each TFactory has its own flag and
        ''' dirty list.
        ''' </summary>
        Private Shared _isIndicatorActive As Boolean
        Private Shared ReadOnly DirtySheetsAndWorkbooks As DirtySheetAndWorkbookList = New DirtySheetAndWorkbookList()

        Public Shared ReadOnly Property IsIndicatorActive As Boolean
            Get
                Return _isIndicatorActive
            End Get
        End Property

        Public Shared Sub ShowOrHide(activeSheet As Object)
            If _isIndicatorActive Then
                Hide(activeSheet)
            Else
                Show(activeSheet)
            End If
        End Sub

        Public Shared Sub ShowIndicator(activeSheet As Object)
            If _isIndicatorActive Then Return

            Show(activeSheet)
        End Sub

        Public Shared Sub TryHideInActiveSheet()
            ' Any failure reading the active sheet or hiding is swallowed, so this cleanup never
            ' throws back into Excel.
            Try
                If _isIndicatorActive Then
                    TryHideInSheet(Application.ActiveSheet)
                End If
            Catch
                ' do nothing
            End Try
        End Sub

        ''' <summary>True when an indicator was shown and has been taken off the sheet.</summary>
        Public Shared Function TryHideInSheet(activeSheet As Object) As Boolean
            Dim wasActive = _isIndicatorActive
            Try
                Hide(activeSheet)
                Return wasActive
            Catch
                ' do nothing
                Return False
            End Try
        End Function

        Private Shared Sub Show(activeSheet As Object)
            Dim indicator = (New TFactory()).Build(activeSheet)
            ' AssertCanShow runs before any state changes. If it throws, no hooks are added and
            ' the flag stays False.
            indicator.AssertCanShow()
            ' Must run before Add, because HookApplicationHandlers checks IsEmpty to tell whether
            ' workbook hooks are already attached.
            HookApplicationHandlers()
            _isIndicatorActive = True
            DirtySheetsAndWorkbooks.Add(activeSheet)
            indicator.Show()
        End Sub

        Private Shared Sub Hide(activeSheet As Object)
            Dim indicator = (New TFactory()).Build(activeSheet)
            Dim isFullyHidden As Boolean = indicator.Hide()

            If isFullyHidden Then
                ' the sheet is actually being hidden, not just put in background
                DirtySheetsAndWorkbooks.Remove(activeSheet)
                _isIndicatorActive = False
                ' Runs after Remove so RemoveHooks sees the updated list when deciding whether to
                ' drop the workbook hooks.
                RemoveHooks()
            Else
                ' An indicator that is only put in the background still marks the sheet dirty, so
                ' save and close still see the workbook.
                DirtySheetsAndWorkbooks.Add(activeSheet)
            End If
        End Sub

        ''' <summary>
        ''' Weave a defensive net
        ''' </summary>
        Private Shared Sub HookApplicationHandlers()
            HookForCurrentSheet()
            If DirtySheetsAndWorkbooks.IsEmpty() Then
                ' if there was already a sheet with an indicator active, the handlers should have been hooked already,
                ' otherwise, hook them
                HookForWorkbook()
            End If
        End Sub

        Private Shared Sub RemoveHooks()
            ' Hooks are only removed when the host is Excel.
            If Not Engine.IsExcel Then Return

            RemoveHooksForCurrentSheet()
            If DirtySheetsAndWorkbooks.IsEmpty() Then
                RemoveHooksForWorkbook()
            End If
        End Sub

        ''' <summary>
        ''' Printing is never cancelled here; cancel is left as Excel passed it.
        ''' </summary>
        Private Shared Sub TryHideBeforePrint(workbook As MsExcel.Workbook, ByRef cancel As Boolean)
            TryHideInSheet(workbook.ActiveSheet)
        End Sub

        Private Shared Sub TryHideBeforeClose(workbook As MsExcel.Workbook, ByRef cancel As Boolean)
            TryHideInActiveSheetOnSaveOrClose(workbook, cancel, duringSave:=False)
        End Sub

        Private Shared Sub HideBeforeSave(workbook As MsExcel.Workbook, saveAsUI As Boolean, ByRef cancel As Boolean)
            TryHideInActiveSheetOnSaveOrClose(workbook, cancel, duringSave:=True)
        End Sub

        ''' <summary>
        ''' If the workbook has any sheet with an indicator active (e.g. if the user hasn't wanted to stop the edit on
        ''' the active sheet), displays which sheet should be fixed, remove the active indicator and abort the save/close
        ''' (only if the user didn't want to force save/close of the file).
        ''' </summary>
        ''' <param name="duringSave">Whether a warning should be displayed to complete a refresh, or just to warn that something might come out dirty.</param>
        Private Shared Sub TryHideInActiveSheetOnSaveOrClose(workbook As MsExcel.Workbook, ByRef cancel As Boolean, duringSave As Boolean)
            Dim activeSheet = workbook.ActiveSheet
            Try
                ' The check in Finally runs even when Hide throws, so a failed hide still reaches
                ' the warning.
                Hide(activeSheet)
            Finally
                If Not cancel AndAlso (_isIndicatorActive OrElse DirtySheetsAndWorkbooks.ContainsWorkbook(workbook)) Then
                    ' at this point, if cancel is true, we do nothing since we won't close/save
                    ' otherwise, we have active cell dirty indicator
                    _isIndicatorActive = False
                    RemoveHooks()
                    Dim errorDialogResponse As DialogResult = ShowErrorMessage(duringSave)
                    ' Any answer other than No lets the save or close go ahead.
                    If errorDialogResponse = DialogResult.No Then
                        ' cancel close or save
                        cancel = True
                    Else
                        ' rectify the force stop of refresh and continue close/save
                        DirtySheetsAndWorkbooks.RemoveWorkbook(workbook.FullName)
                        RemoveHooks()
                    End If
                End If
            End Try
        End Sub

        Private Shared Function ShowErrorMessage(duringSave As Boolean) As DialogResult
            If duringSave Then
                Return (New TFactory()).ShowSavingErrorMessage()
            Else
                Return (New TFactory()).ShowClosingErrorMessage()
            End If
        End Function
    End Class
End Namespace
