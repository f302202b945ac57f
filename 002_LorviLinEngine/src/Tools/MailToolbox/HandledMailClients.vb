' Mail clients that the code handles. OutLook takes MailClient.MicrosoftOutlook, which is 1, and
' Lotus is 2, so NotHandled 0 is the only value that is not handled.
Namespace Tools.MailToolbox
Public Enum HandledMailClients
    NotHandled = 0
    OutLook = MailClient.MicrosoftOutlook
    Lotus = 2
End Enum
End Namespace
