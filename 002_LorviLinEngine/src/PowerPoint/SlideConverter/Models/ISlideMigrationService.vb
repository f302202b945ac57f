' Migrates a source SlideRange into a target presentation and returns the report type that
' ISlideMigrationDestinationPaneService.Display takes.
Namespace PowerPoint.SlideConverter.Models
Public Interface ISlideMigrationService
    Function MigrateSlides(sourceSlides As Microsoft.Office.Interop.PowerPoint.SlideRange, targetPresentation As Microsoft.Office.Interop.PowerPoint.Presentation) As MigrationBetweenPresentationsReport
End Interface
End Namespace
