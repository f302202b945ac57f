' Opens a mail with the given files attached, passing nameWithoutExtension and the file list to
' MailOpener, then hands each returned mail object to NaR.
Imports LorviLin.Engine.Tools
Imports LorviLin.Engine.Tools.MailToolbox

Namespace Tool
Public Class MailHelper

Public Shared Sub SendMailWithAttachment(ByVal nameWithoutExtension As String, ByVal filePath As IEnumerable(Of String))
    Try
        Dim outlook = MailOpener.PopMailWithObjectModelAndAttachment("", nameWithoutExtension, "", "", filePath.ToList())
        ToolsPpt.NaR(outlook.OutInspector)
        ToolsPpt.NaR(outlook.OutMail)
        ToolsPpt.NaR(outlook.OutLookApp)
    Catch ex As Exception
        ' Any failure is rethrown with a localized message, a blank line and the original message,
        ' keeping the original as the inner exception.
        Throw New Exception(LorviLin.Common.Language.Messages.Instance.Mail.CouldNotCreateEmail + Environment.NewLine + Environment.NewLine + ex.Message, ex)
    End Try
End Sub
End Class
End Namespace
