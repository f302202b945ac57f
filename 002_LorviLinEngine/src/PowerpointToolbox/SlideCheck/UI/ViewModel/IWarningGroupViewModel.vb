' A group of warning view models with a fix-all command and counts of solved and pending warnings.
Imports LorviLin.Engine.PowerpointToolbox.SlideCheck.UI.Commands

Namespace PowerpointToolbox.SlideCheck.UI.ViewModel
Public Interface IWarningGroupViewModel
    ReadOnly Property FixAll As MultipleFixCommand
    ReadOnly Property Warnings As List(Of WarningViewModel)
    ReadOnly Property SolvedCount As Integer
    ReadOnly Property PendingCount As Integer
End Interface

End Namespace
