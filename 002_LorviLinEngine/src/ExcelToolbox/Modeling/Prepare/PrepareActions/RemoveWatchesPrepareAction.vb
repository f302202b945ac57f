' Deletes all watches registered on the Excel application and reports how many were removed. The
' work runs against the Application object, not a worksheet. Each Prepare call builds its own
' manual updater with a total of 1, counts the watches, deletes them in one call, and finishes by
' setting progress to that single step. The report persists across calls, while the updater does
' not.
Imports Microsoft.Office.Interop.Excel

Namespace ExcelToolbox.Modeling.Prepare.PrepareActions
    Friend Class RemoveWatchesPrepareAction
        Inherits PrepareAction(Of Microsoft.Office.Interop.Excel.Application)

        Private Const ActionType As PrepareActionType = PrepareActionType.RemoveWatches

        ''' <summary>
        ''' Unlike the worksheet actions, this report is built with its final flag set to True.
        ''' </summary>
        Private ReadOnly _report As LorviLin.Engine.ExcelToolbox.Modeling.Prepare.PrepareWaitFormUpdater.SimplePrepareReport = New PrepareWaitFormUpdater.SimplePrepareReport(Common.Language.Messages.Instance.Excel.Modeling.Clean.CleanReport.RemoveWatchesSuccess,
                                                                 Common.Language.Messages.Instance.Excel.Modeling.Clean.CleanReport.RemoveWatchesFailure,
                                                                 Common.Language.Messages.Instance.Excel.Modeling.Clean.CleanReport.RemoveWatchesSuccessPlural,
                                                                 Common.Language.Messages.Instance.Excel.Modeling.Clean.CleanReport.RemoveWatchesFailurePlural,
                                                                 True)

        Friend Overrides ReadOnly Property CheckRange As Boolean
            Get
                Return False
            End Get
        End Property

        Friend Overrides ReadOnly Property Description As String
            Get
                Return Common.Language.Messages.Instance.Excel.Modeling.Clean.CleanAction.RemoveWatchesDescription
            End Get
        End Property

        Protected Overrides Sub Prepare(application As Microsoft.Office.Interop.Excel.Application)
            ' A fresh updater is created on every call, with a total of one step, because the
            ' whole action is a single operation on the application.
            Dim waitFormUpdater As New PrepareWaitFormUpdater.ManualPrepareWaitFormUpdater(_report,
                                                                                           1,
                                                                                           ActionType)

            Dim watches As Watches = application.Watches
            ' The count is taken before Delete empties the collection. For example, 3 watches add
            ' 3 to Success.
            Dim oldCount As Integer = watches.Count
            Try
                watches.Delete()
                _report.Success += oldCount
            Catch ex As Exception
                Common.Logging.Log.Error("couldn't delete watches", ex)
                ' Failed is assigned 1 here instead of being incremented, so repeated failures
                ' leave it at 1.
                _report.Failed = 1
                waitFormUpdater.Fail()
            End Try
            ' Progress is set to the one declared step on both the success and the failure path.
            waitFormUpdater.SetProgress(1)
        End Sub
    End Class
End Namespace
