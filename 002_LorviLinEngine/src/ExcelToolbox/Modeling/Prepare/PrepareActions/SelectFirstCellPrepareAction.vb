' Selects cell A1 on each worksheet passed to Prepare. Each sheet is recorded as one success or
' one failure in a shared report. The window-aware updater is not created with the instance. It is
' built on the first call from that call's worksheet and reused for every later sheet. Any
' exception while getting or selecting the cell is logged and counted, and progress moves forward
' either way.
Imports Microsoft.Office.Interop.Excel

Namespace ExcelToolbox.Modeling.Prepare.PrepareActions
    Friend Class SelectFirstCellPrepareAction
        Inherits PrepareAction(Of Worksheet)

        Private Const ActionType As PrepareActionType = PrepareActionType.SelectFirstCell

        Private ReadOnly _report As New LorviLin.Engine.ExcelToolbox.Modeling.Prepare.PrepareWaitFormUpdater.SimplePrepareReport(Common.Language.Messages.Instance.Excel.Modeling.Clean.CleanReport.SelectFirstCellSuccess,
                                                                 Common.Language.Messages.Instance.Excel.Modeling.Clean.CleanReport.SelectFirstCellFailure,
                                                                 Common.Language.Messages.Instance.Excel.Modeling.Clean.CleanReport.SelectFirstCellSuccessPlural,
                                                                 Common.Language.Messages.Instance.Excel.Modeling.Clean.CleanReport.SelectFirstCellFailurePlural,
                                                                 False)

        ''' <summary>
        ''' This field is not ReadOnly because it stays Nothing until the first Prepare call
        ''' supplies a worksheet.
        ''' </summary>
        Private _PrepareWaitFormUpdater As PrepareWaitFormUpdater.WindowWorksheetPrepareWaitFormUpdater

        Friend Overrides ReadOnly Property CheckRange As Boolean
            Get
                Return False
            End Get
        End Property

        Friend Overrides ReadOnly Property Description As String
            Get
                Return Common.Language.Messages.Instance.Excel.Modeling.Clean.CleanAction.SelectFirstCellDescription
            End Get
        End Property

        Protected Overrides Sub Prepare(worksheet As Worksheet)
            ' Only the first worksheet is passed to the updater's constructor. Later calls reuse
            ' that instance unchanged.
            If _PrepareWaitFormUpdater Is Nothing Then _PrepareWaitFormUpdater = New PrepareWaitFormUpdater.WindowWorksheetPrepareWaitFormUpdater(_report, worksheet, ActionType)

            Try
                Dim firstCell As Range = worksheet("A1")
                ' Select can throw, for example when the sheet is not the active one. The Catch
                ' below absorbs this, so the run continues with the next sheet.
                firstCell.Select()
                _report.Success += 1
            Catch ex As Exception
                Common.Logging.Log.Error("couldn't select first cell", ex)
                _report.Failed += 1
                _PrepareWaitFormUpdater.Fail()
            End Try
            ' This is reached after both branches, so every sheet moves progress forward exactly
            ' once.
            _PrepareWaitFormUpdater.SetProgress()
        End Sub
    End Class
End Namespace
