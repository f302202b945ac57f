' Mail clients with implicit values: LotusNotes 0 and MicrosoftOutlook 1.
' HandledMailClients.OutLook reuses MicrosoftOutlook.
Namespace Tools.MailToolbox
Public Enum MailClient
    LotusNotes
    MicrosoftOutlook
End Enum
End Namespace
