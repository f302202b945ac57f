' Shows a migration report by handing it to the conversion tools service's success pane. It is the
' ISlideMigrationDestinationPaneService variant that does not open SlideConverterPaneHostForm.
Imports LorviLin.Engine.PowerPoint.ConversionTools
Imports LorviLin.Engine.PowerPoint.SlideConverter.Models

Namespace PowerPoint.SlideConverter.UI.Navigation
    Public Class SlideMigrationDestinationPanePlusService
        Implements ISlideMigrationDestinationPaneService

        Private ReadOnly _conversionToolsService As IConversionToolsService

        Public Sub New(conversionToolsService As IConversionToolsService)
            _conversionToolsService = conversionToolsService
        End Sub

        Public Sub Display(report As MigrationBetweenPresentationsReport) Implements ISlideMigrationDestinationPaneService.Display
            _conversionToolsService.OpenSuccessPane(report)
        End Sub
    End Class
End Namespace
