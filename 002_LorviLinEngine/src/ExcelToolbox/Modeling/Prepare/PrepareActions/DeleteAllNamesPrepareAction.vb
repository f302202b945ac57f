' Deletes every defined name in a workbook and tallies the outcome in a simple success/failure
' report. A manual progress updater is sized from the workbook's name count before the loop
' starts. Each name goes to a helper that handles its own failure, so the loop always reaches the
' end of the names.
Imports Microsoft.Office.Interop.Excel
Imports LorviLin.Common.Language
Imports LorviLin.Common.Logging
Imports LorviLin.Engine.ExcelToolbox.Modeling.Prepare.PrepareWaitFormUpdater
Imports LorviLin.Engine.Tools.Extensions

Namespace ExcelToolbox.Modeling.Prepare.PrepareActions
  Friend Class DeleteAllNamesPrepareAction
          Inherits PrepareAction(Of Workbook)
    Private Const ActionType As PrepareActionType = PrepareActionType.DeleteAllNames

    Friend Overrides ReadOnly Property CheckRange As Boolean
    Friend Overrides ReadOnly Property Description As String


    Public Sub New()
      _CheckRange = False
      _Description = Messages.Instance.Excel.Modeling.Clean.CleanAction.DeleteAllNamesDescription
    End Sub

    Protected Overrides Sub Prepare(ByVal workbook As Workbook)
      Dim report = New SimplePrepareReport(Messages.Instance.Excel.Modeling.Clean.CleanReport.DeleteNamesSuccess, Messages.Instance.Excel.Modeling.Clean.CleanReport.DeleteNamesFailure, Messages.Instance.Excel.Modeling.Clean.CleanReport.DeleteNamesSuccessPlural, Messages.Instance.Excel.Modeling.Clean.CleanReport.DeleteNamesFailurePlural)

      ' The total comes from workbook.Names.Count before any deletion. Progress is incremented
      ' after every attempt, whether it succeeded or failed, so the bar reaches that total.
      Dim prepareWaitFormUpdater = New ManualPrepareWaitFormUpdater(report, workbook.Names.Count, PrepareActionType.DeleteAllNames)

      For Each objName As Microsoft.Office.Interop.Excel.Name In workbook.SaferNamesForIteration
        TryDelete(report, objName, prepareWaitFormUpdater)
        prepareWaitFormUpdater.IncrementProgress()
      Next
    End Sub

    ''' <summary>
    ''' A failed Delete is logged, counted as failed and flagged on the updater, but not rethrown,
    ''' so one name that cannot be removed does not stop the rest.
    ''' </summary>
    Private Shared Sub TryDelete(report As ISimplePrepareReport, name As Microsoft.Office.Interop.Excel.Name, prepareWaitFormUpdater As IManualPrepareWaitFormUpdater)
      Try
        name.Delete()
        report.Success += 1
      Catch ex As Exception
        Log.Error("couldn't remove a name", ex)
        report.Failed += 1
        prepareWaitFormUpdater.Fail()
      End Try
    End Sub
  End Class
End Namespace
