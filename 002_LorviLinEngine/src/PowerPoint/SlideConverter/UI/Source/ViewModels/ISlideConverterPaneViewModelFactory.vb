' Creates the SlideConverterPaneViewModel for a source presentation.
Namespace PowerPoint.SlideConverter.UI.Source.ViewModels
Public Interface ISlideConverterPaneViewModelFactory
    Function Create(sourcePresentation As Microsoft.Office.Interop.PowerPoint.Presentation) As SlideConverterPaneViewModel
End Interface
End Namespace
