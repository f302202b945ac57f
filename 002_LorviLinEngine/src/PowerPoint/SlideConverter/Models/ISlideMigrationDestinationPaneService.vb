' Shows a MigrationBetweenPresentationsReport in the destination pane.
Namespace PowerPoint.SlideConverter.Models
Public Interface ISlideMigrationDestinationPaneService
    Sub Display(report As MigrationBetweenPresentationsReport)
End Interface
End Namespace
