' Shows a migration report by passing it to SlideConverterPaneHostForm.LaunchDestinationPane.
Imports LorviLin.Engine.PowerPoint.SlideConverter.Models

Namespace PowerPoint.SlideConverter.UI.Navigation
    Public Class SlideMigrationDestinationPaneService
        Implements ISlideMigrationDestinationPaneService

        Public Sub Display(report As MigrationBetweenPresentationsReport) Implements ISlideMigrationDestinationPaneService.Display
            SlideConverterPaneHostForm.LaunchDestinationPane(report)
        End Sub
    End Class
End Namespace
