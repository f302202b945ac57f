' Declares a report rendered as a String, and a simple variant that keeps Long success and failure
' counts.
Namespace ExcelToolbox.Modeling.Prepare.PrepareWaitFormUpdater
Public Interface IPrepareReport

    Function Report(Optional uncaughtException As Boolean = False) As String

End Interface

Public Interface ISimplePrepareReport
    Inherits IPrepareReport

    Property Success As Long
    Property Failed As Long

End Interface
End Namespace
