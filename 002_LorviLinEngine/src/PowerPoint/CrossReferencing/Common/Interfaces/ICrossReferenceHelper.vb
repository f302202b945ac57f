' Finds the referenceable slide for an outline node and gets the current selection.
Imports LorviLin.Engine.PowerPoint.CrossReferencing.ViewModels.Outline.Nodes

Namespace PowerPoint.CrossReferencing.Common.Interfaces
    Public Interface ICrossReferenceHelper
        Function GetReferenceableSlide(node As CrossReferenceNodeViewModel) As IReferenceableSlide
        Function GetSelection() As ISelection
    End Interface
End Namespace
