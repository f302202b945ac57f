' Builds report text from success and failure counts, using singular or plural format strings.
Imports LorviLin.Common.Attributes
Imports LorviLin.Common.Language

Namespace ExcelToolbox.Modeling.Prepare.PrepareWaitFormUpdater
<Serializable>
<UiSerialization()>
<SerializedInAttribute(Method.Direct)>
Friend Class SimplePrepareReport
    Implements ISimplePrepareReport

    Public Property Success As Long Implements ISimplePrepareReport.Success
    Public Property Failed As Long Implements ISimplePrepareReport.Failed
    Private Property AtLeastFailed As Boolean
    Private Property SuccessMsg As String
    Private Property FailureMsg As String
    Private Property SuccessMsgPlural As String
    Private Property FailureMsgPlural As String

    Public Sub New(successMsg As String, failureMsg As String, successMsgPlural As String, failureMsgPlural As String, Optional atLeastFailed As Boolean = False)
        Me.SuccessMsg = successMsg
        Me.FailureMsg = failureMsg
        Me.SuccessMsgPlural = successMsgPlural
        Me.FailureMsgPlural = failureMsgPlural
        Me.AtLeastFailed = atLeastFailed
    End Sub

    Public Overridable Function Report(Optional uncaughtException As Boolean = False) As String Implements IPrepareReport.Report
        Dim reportText As String
        ' Counts 0 and 1 use the singular text and 2 or more use the plural; with Success = 3,
        ' SuccessMsgPlural is formatted with 3.
        If Success < 2 Then
            reportText = String.Format(SuccessMsg, Success)
        Else
            reportText = String.Format(SuccessMsgPlural, Success)
        End If

        ' The failure line appears only when something failed or an uncaught exception is flagged.
        If Failed <> 0 OrElse uncaughtException Then
            reportText &= Environment.NewLine

            ' With an uncaught exception and Failed = 0, Failed becomes 1 and the line reads the
            ' AtLeast text followed by FailureMsg formatted with 1. The changed count stays on the
            ' object after the call.
            If uncaughtException OrElse AtLeastFailed Then
                If Failed = 0 Then
                    Failed = 1
                End If
                reportText &= Messages.Instance.Excel.Modeling.Clean.CleanReport.AtLeast & " "
            End If

            If Failed < 2 Then
                reportText &= String.Format(FailureMsg, Failed)
            Else
                reportText &= String.Format(FailureMsgPlural, Failed)
            End If
        End If

        Return reportText
    End Function

End Class
End Namespace
