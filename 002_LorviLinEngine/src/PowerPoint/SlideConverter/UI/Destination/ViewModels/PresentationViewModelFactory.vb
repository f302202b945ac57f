' Creates presentation view models for target presentations. It passes along the PowerPoint
' application, the migration service and the destination pane service it received at construction.
' The type it returns comes from the Source.ViewModels namespace, even though the factory lives
' under Destination.
Imports LorviLin.Engine.PowerPoint.SlideConverter.Models

Namespace PowerPoint.SlideConverter.UI.Destination.ViewModels
    Public Class PresentationViewModelFactory
        Implements IPresentationViewModelFactory

        Private ReadOnly _slideMigrationService As ISlideMigrationService
        Private ReadOnly _application As Microsoft.Office.Interop.PowerPoint.Application
        Private ReadOnly _slideMigrationDestinationPaneService As ISlideMigrationDestinationPaneService

        Public Sub New(application As Microsoft.Office.Interop.PowerPoint.Application,
                       slideMigrationService As ISlideMigrationService,
                       slideMigrationDestinationPaneService As ISlideMigrationDestinationPaneService)
            _slideMigrationService = slideMigrationService
            _slideMigrationDestinationPaneService = slideMigrationDestinationPaneService
            _application = application
        End Sub

        ''' <summary>
        ''' Each call returns a new view model, and nothing is cached between calls.
        ''' </summary>
        Public Function Create(targetPresentation As Microsoft.Office.Interop.PowerPoint.Presentation) As Source.ViewModels.PresentationViewModel Implements IPresentationViewModelFactory.Create
            Return New LorviLin.Engine.PowerPoint.SlideConverter.UI.Source.ViewModels.PresentationViewModel(targetPresentation, _application, _slideMigrationService, _slideMigrationDestinationPaneService)
        End Function
    End Class
End Namespace
