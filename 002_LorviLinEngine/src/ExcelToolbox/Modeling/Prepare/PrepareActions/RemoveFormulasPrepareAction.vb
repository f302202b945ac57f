' Replaces every formula in a worksheet's used range with its current value. The outcome is
' recorded as one success or one failure per sheet in a report shared across calls. Prepare first
' lets the shared updater initialise for the sheet. It then recalculates the used range and hands
' the range to TrySetUsedRange, which does the overwrite and all the error handling. Progress is
' set after each sheet, whatever the result.
Imports Microsoft.Office.Interop.Excel

Namespace ExcelToolbox.Modeling.Prepare.PrepareActions
    Friend Class RemoveFormulasPrepareAction
        Inherits PrepareAction(Of Worksheet)

        Private Const ActionType As PrepareActionType = PrepareActionType.RemoveFormulas

        Private ReadOnly _report As New PrepareWaitFormUpdater.SimplePrepareReport(Common.Language.Messages.Instance.Excel.Modeling.Clean.CleanReport.RemoveFormulasSuccess,
                                                                                   Common.Language.Messages.Instance.Excel.Modeling.Clean.CleanReport.RemoveFormulasFailure,
                                                                                   Common.Language.Messages.Instance.Excel.Modeling.Clean.CleanReport.RemoveFormulasSuccessPlural,
                                                                                   Common.Language.Messages.Instance.Excel.Modeling.Clean.CleanReport.RemoveFormulasFailurePlural,
                                                                                   False)

        Private ReadOnly _PrepareWaitFormUpdater As New PrepareWaitFormUpdater.WorksheetPrepareWaitFormUpdater(_report, ActionType)

        ''' <summary>
        ''' This action returns True here, while the other actions in this group return False.
        ''' </summary>
        Friend Overrides ReadOnly Property CheckRange As Boolean
            Get
                Return True
            End Get
        End Property

        Friend Overrides ReadOnly Property Description As String
            Get
                Return Common.Language.Messages.Instance.Excel.Modeling.Clean.CleanAction.RemoveFormulasDescription
            End Get
        End Property

        Protected Overrides Sub Prepare(sheet As Worksheet)
            _PrepareWaitFormUpdater.InitializeIfNeeded(sheet)

            Dim usedRange As Range = sheet.UsedRange

            ' Recalculating first ensures the values written back are current results and not
            ' stale cached ones.
            usedRange.Calculate()
            TrySetUsedRange(usedRange)
            _PrepareWaitFormUpdater.SetProgress()
        End Sub

        ''' <summary>
        ''' The debugger treats this method as non-user code, so under Just My Code it does not stop
        ''' on the exceptions caught below.
        ''' </summary>
        <DebuggerNonUserCode>
        Private Sub TrySetUsedRange(usedRange As Microsoft.Office.Interop.Excel.Range)
            Try
                ' Reading Value gives the computed results and assigning them back overwrites each
                ' formula with its result. A very large range can exhaust memory during this round
                ' trip.
                usedRange.Value = usedRange.Value
                _report.Success += 1
            Catch ex As System.OutOfMemoryException
                ' Out-of-memory is caught before the general handler and logged as fatal. Both
                ' paths still add one failure and mark the updater as failed.
                Common.Logging.Log.Fatal("Prepare : out of mem exception in remove formulas, range is too large", ex)
                _report.Failed += 1
                _PrepareWaitFormUpdater.Fail()
            Catch ex As Exception
                Common.Logging.Log.Error("Prepare : protected sheet or TCD in remove formulas", ex)
                _report.Failed += 1
                _PrepareWaitFormUpdater.Fail()
            End Try
        End Sub
    End Class
End Namespace
