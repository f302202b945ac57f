' Creates a PresentationViewModel for the target presentation of a slide conversion.
Imports Microsoft.Office.Interop.PowerPoint
Imports LorviLin.Engine.PowerPoint.SlideConverter.UI.Source.ViewModels

Namespace PowerPoint.SlideConverter.UI.Destination.ViewModels
Public Interface IPresentationViewModelFactory
    Function Create(targetPresentation As Presentation) As PresentationViewModel
End Interface
End Namespace
