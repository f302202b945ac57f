' Exposes BeforePasteEvent, passing the PowerPoint selection to its handlers.
Imports Microsoft.Office.Interop.PowerPoint

Namespace PowerPoint.UserEvents
    Public Interface IUserPasteEventBearer
        Event BeforePasteEvent(selection As Selection)
    End Interface
End Namespace
