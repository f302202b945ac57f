' Shows a warning message box saying the content could not be anonymized when the reported result
' is a failure; a successful result returns without showing anything.
Imports LorviLin.Common
Imports LorviLin.Common.Language

Namespace PowerpointToolbox.Anonymizing
    Public Class MsgBoxReporter
        Implements IReporter
        Public Sub ReportToUser(success As Boolean) Implements IReporter.ReportToUser
            If success Then
                Return
            End If
            UserDialog.ShowMsgBox(Messages.PowerPoint.Anonymizing.CouldNotAnonymize, MsgBoxStyle.Information Or MsgBoxStyle.MsgBoxSetForeground, Messages.Instance.Common.TitleWarning)
        End Sub
    End Class
End Namespace
