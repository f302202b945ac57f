Imports LorviLin.Common.Logging

Namespace Tools.MailToolbox
    ''' <summary>
    ''' Opens a new mail for the user to send, in the default mail client: Outlook through its
    ''' object model (with attachments), Lotus Notes through its toolbox, or a mailto: link.
    ''' </summary>
    Public NotInheritable Class MailOpener
        Private Const OutlookMailItem As Integer = 0

        ''' <summary>The Outlook objects of an opened mail, for the caller to release.</summary>
        Public Class OpenedMail
            Public Property OutLookApp As Object
            Public Property OutMail As Object
            Public Property OutInspector As Object
        End Class

        Private Sub New()
        End Sub

        ''' <summary>A mail without attachment, through the system's mailto: handler.</summary>
        Public Shared Sub PopMailWithMailto(sendTo As String, subject As String, body As String)
            Process.Start($"mailto:{sendTo}?subject={Uri.EscapeDataString(If(subject, ""))}&body={Uri.EscapeDataString(If(body, ""))}")
        End Sub

        Public Shared Function PopMailWithObjectModelAndAttachment(sendTo As String, subject As String, body As String, extraMessage As String, attachment As String) As OpenedMail
            Return PopMailWithObjectModelAndAttachment(sendTo, subject, body, extraMessage, New List(Of String) From {attachment})
        End Function

        ''' <summary>
        ''' Opens the mail in the default client, extraMessage following the body. Throws when no
        ''' handled client (Outlook with its object model, Lotus Notes) is found.
        ''' </summary>
        Public Shared Function PopMailWithObjectModelAndAttachment(sendTo As String, subject As String, body As String, extraMessage As String, attachments As List(Of String)) As OpenedMail
            Dim fullBody = If(String.IsNullOrEmpty(extraMessage), body, body & Environment.NewLine & extraMessage)
            Select Case DefaultMailClient.GetDefaut()
                Case HandledMailClients.Lotus
                    LotusToolBox.PopWithAttachments(sendTo, subject, attachments)
                    Return New OpenedMail()
                Case HandledMailClients.OutLook
                    If DefaultMailClient.IsNewOutlook() = True Then
                        Throw New NotSupportedException("The new Outlook has no object model to open a mail with attachments.")
                    End If
                    Return PopOutlookMail(sendTo, subject, fullBody, attachments)
                Case Else
                    Throw New NotSupportedException("No handled mail client is installed.")
            End Select
        End Function

        Private Shared Function PopOutlookMail(sendTo As String, subject As String, body As String, attachments As List(Of String)) As OpenedMail
            Log.Info("Opening a mail in Outlook")
            Dim outlookApp As Object = CreateObject("Outlook.Application")
            Dim mail As Object = outlookApp.CreateItem(OutlookMailItem)
            mail.To = sendTo
            mail.Subject = subject
            mail.Body = body
            For Each attachment In attachments.Where(Function(a) Not String.IsNullOrEmpty(a))
                mail.Attachments.Add(attachment)
            Next
            Dim inspector As Object = mail.GetInspector
            inspector.Display()
            Return New OpenedMail With {.OutLookApp = outlookApp, .OutMail = mail, .OutInspector = inspector}
        End Function
    End Class
End Namespace
