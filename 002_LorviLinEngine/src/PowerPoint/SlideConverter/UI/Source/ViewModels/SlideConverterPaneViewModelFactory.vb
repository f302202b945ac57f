' Creates a SlideConverterPaneViewModel for a source presentation. It hands over the PowerPoint
' application and the presentation view model factory supplied at construction.
Namespace PowerPoint.SlideConverter.UI.Source.ViewModels
    Public Class SlideConverterPaneViewModelFactory
        Implements ISlideConverterPaneViewModelFactory

        Private ReadOnly _application As Microsoft.Office.Interop.PowerPoint.Application
        Private ReadOnly _presentationViewModelFactory As UI.Destination.ViewModels.IPresentationViewModelFactory

        Public Sub New(application As Microsoft.Office.Interop.PowerPoint.Application, presentationViewModelFactory As UI.Destination.ViewModels.IPresentationViewModelFactory)
            _application = application
            _presentationViewModelFactory = presentationViewModelFactory
        End Sub

        Public Function Create(sourcePresentation As Microsoft.Office.Interop.PowerPoint.Presentation) As SlideConverterPaneViewModel Implements ISlideConverterPaneViewModelFactory.Create
            ' Each call builds a new view model, and all of them share the same application and
            ' factory.
            Return New SlideConverterPaneViewModel(_application, _presentationViewModelFactory, sourcePresentation)
        End Function
    End Class
End Namespace
