' Strips autocolor formatting from each worksheet it is given by calling the shared Autocolor
' instance's Uncolor over the sheet's approximate used range. One instance keeps adding to the
' sheet, success and failure counts across calls, and its report appends the sheet count to the
' base message. Uncolor receives a callback that refreshes the progress display, throttled by a
' stopwatch so refreshes happen only after more than 200 ms have passed since the last one.
Imports Microsoft.Office.Interop.Excel
Imports LorviLin.Common.Language
Imports LorviLin.Common.Logging
Imports LorviLin.Engine.ExcelToolbox.Modeling.Prepare.PrepareWaitFormUpdater
Imports LorviLin.Engine.Tools.Extensions

Namespace ExcelToolbox.Modeling.Prepare.PrepareActions
  Friend Class RemoveAutocolorPrepareAction
          Inherits PrepareAction(Of Worksheet)
    Private Const ActionType As PrepareActionType = PrepareActionType.RemoveAutocolor
    Private Const MinimumMillisecondsBetweenRefresh As Short = 200

    Private ReadOnly _report As RemoveAutocolorReport
    Private ReadOnly _prepareWaitFormUpdater As WorksheetPrepareWaitFormUpdater
    ''' <summary>
    ''' Started in the constructor, so the first callback can refresh at once if more than 200 ms
    ''' have passed since construction.
    ''' </summary>
    Private ReadOnly _timer As New Stopwatch

    Friend Overrides ReadOnly Property CheckRange As Boolean
      Get
        Return True
      End Get
    End Property

    Friend Overrides ReadOnly Property Description As String
      Get
        Return Messages.Instance.Excel.Modeling.Clean.CleanAction.RemoveAutocolorDescription
      End Get
    End Property

    Public Sub New()
      _report = New RemoveAutocolorReport(
        Messages.instance.Excel.Modeling.Clean.CleanReport.RemoveAutocolorSuccess,
        Messages.instance.Excel.Modeling.Clean.CleanReport.RemoveAutocolorFailure,
        Messages.instance.Excel.Modeling.Clean.CleanReport.RemoveAutocolorSuccessPlural,
        Messages.instance.Excel.Modeling.Clean.CleanReport.RemoveAutocolorFailurePlural)
      _prepareWaitFormUpdater = New WorksheetPrepareWaitFormUpdater(_report, PrepareActionType.RemoveAutocolor)
      _timer.Start()
    End Sub

    Protected Overrides Sub Prepare(ByVal worksheet As Worksheet)
      _prepareWaitFormUpdater.InitializeIfNeeded(worksheet)
      ' The sheet is counted before Uncolor runs, so sheets where uncoloring fails still appear in
      ' the sheet total.
      _report.Sheet += 1

      Try
        Dim autocolorResult = Autocolor.Autocolor.GetInstance().Uncolor(worksheet.ApproximateUsedRangeWithData, False, AddressOf ForceRefresh)
        ' Success adds one for each item Uncolor returns, while a failure adds exactly one for the
        ' whole sheet.
        _report.Success += autocolorResult.LongCount()
      Catch ex As Exception
        Log.Error("couldn't uncolor", ex)
        _report.Failed += 1
        _prepareWaitFormUpdater.Fail()
      End Try

      _prepareWaitFormUpdater.SetProgress()
    End Sub

    Private Sub ForceRefresh()
      If NeedToRefresh() Then
        _prepareWaitFormUpdater.ForceRefresh()
      End If
    End Sub

    ''' <summary>
    ''' The comparison is strictly greater than. For example, a callback at 150 ms returns False and
    ''' leaves the stopwatch running; one at 210 ms returns True and restarts it, so the next
    ''' refresh needs another 200+ ms. Exactly 200 ms does not refresh.
    ''' </summary>
    Private Function NeedToRefresh() As Boolean
      If _timer.ElapsedMilliseconds > MinimumMillisecondsBetweenRefresh Then
        _timer.Restart()
        Return True
      Else
        Return False
      End If
    End Function

    Private Class RemoveAutocolorReport
              Inherits SimplePrepareReport
      Public Sheet As Integer

      Public Sub New(successMsg As String, failureMsg As String, successMsgPlural As String, failureMsgPlural As String)
        MyBase.New(successMsg, failureMsg, successMsgPlural, failureMsgPlural)
      End Sub

      Public Overrides Function Report(Optional uncaughtException As Boolean = False) As String
        ' The sheet count gets the "s" suffix only when it is above 1.
        Return MyBase.Report(uncaughtException) & " " & String.Format(Messages.instance.Excel.Modeling.Clean.CleanReport.RemoveAutocolorSheets, Sheet, If(Sheet > 1, "s", ""))
      End Function
    End Class
  End Class
End Namespace
