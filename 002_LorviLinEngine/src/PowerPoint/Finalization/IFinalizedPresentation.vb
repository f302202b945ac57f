' Finalized presentation that can be opened or sent by mail.
Namespace PowerPoint.Finalization
    Public Interface IFinalizedPresentation
        Sub SendAsMail()
        Sub Open()
    End Interface
End Namespace
