' Removes every cell comment from a worksheet's used range and records the outcome in a report
' kept for the life of the action instance. Prepare runs once per worksheet. Each call lets the
' shared worksheet updater initialise itself, counts the sheet's comments, clears the used range,
' and then moves progress forward. On success the report grows by the number of comments removed.
' On failure it grows by one, and the updater is marked as failed.
Imports Microsoft.Office.Interop.Excel

Namespace ExcelToolbox.Modeling.Prepare.PrepareActions
    Friend Class RemoveCommentsPrepareAction
        Inherits PrepareAction(Of Worksheet)

        Private Const ActionType As PrepareActionType = PrepareActionType.RemoveComments

        ''' <summary>
        ''' One report is shared by all Prepare calls on this instance, so its counts add up across
        ''' every worksheet processed.
        ''' </summary>
        Private ReadOnly _report As New PrepareWaitFormUpdater.SimplePrepareReport(Common.Language.Messages.Instance.Excel.Modeling.Clean.CleanReport.RemoveCommentsSuccess,
                                                                                   Common.Language.Messages.Instance.Excel.Modeling.Clean.CleanReport.RemoveCommentsFailure,
                                                                                   Common.Language.Messages.Instance.Excel.Modeling.Clean.CleanReport.RemoveCommentsSuccessPlural,
                                                                                   Common.Language.Messages.Instance.Excel.Modeling.Clean.CleanReport.RemoveCommentsFailurePlural,
                                                                                   False)

        Private ReadOnly _PrepareWaitFormUpdater As New PrepareWaitFormUpdater.WorksheetPrepareWaitFormUpdater(_report, ActionType)

        Friend Overrides ReadOnly Property CheckRange As Boolean
            Get
                Return False
            End Get
        End Property

        Friend Overrides ReadOnly Property Description As String
            Get
                Return Common.Language.Messages.Instance.Excel.Modeling.Clean.CleanAction.RemoveCommentsDescription
            End Get
        End Property

        Protected Overrides Sub Prepare(worksheet As Worksheet)
            _PrepareWaitFormUpdater.InitializeIfNeeded(worksheet)
            
            Dim comments As Comments = worksheet.Comments
            ' The count is read before clearing, since the collection would be empty afterwards.
            ' For example, a sheet with 5 comments adds 5 to Success.
            Dim oldCount As Integer = comments.Count
            Try
                Dim usedRange As Range = worksheet.UsedRange
                usedRange.ClearComments()
                _report.Success += oldCount
            Catch ex As Exception
                Common.Logging.Log.Error("couldn't remove comments", ex)
                ' A failure counts as one per sheet, not one per comment, so a sheet holding 5
                ' comments that fails adds only 1 to Failed.
                _report.Failed += 1
                _PrepareWaitFormUpdater.Fail()
            End Try
            ' This runs after the Try block, so progress moves forward whether the clear succeeded
            ' or failed.
            _PrepareWaitFormUpdater.SetProgress()
        End Sub
    End Class
End Namespace
