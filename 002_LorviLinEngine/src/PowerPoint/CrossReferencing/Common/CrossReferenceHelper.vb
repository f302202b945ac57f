Imports LorviLin.Engine.PowerPoint.CrossReferencing.Common.Interfaces
Imports LorviLin.Engine.PowerPoint.CrossReferencing.Common.Wrappers
Imports LorviLin.Engine.PowerPoint.CrossReferencing.ViewModels.Outline.Nodes

Namespace PowerPoint.CrossReferencing.Common
    ''' <summary>
    ''' Joins the pane to the active presentation: the slide of an outline node, and the
    ''' selection of the active window.
    ''' </summary>
    Public Class CrossReferenceHelper
        Implements ICrossReferenceHelper

        ''' <summary>
        ''' Nothing without a node or when its slide is gone. The slide gets its Guid here, the
        ''' first time a cross-reference may point to it.
        ''' </summary>
        Public Function GetReferenceableSlide(node As CrossReferenceNodeViewModel) As IReferenceableSlide Implements ICrossReferenceHelper.GetReferenceableSlide
            If node Is Nothing Then Return Nothing
            Dim slide = Engine.PowerPoint.Application.ActivePresentation.Slides.FindBySlideID(node.SlideID)
            If slide Is Nothing Then Return Nothing
            Dim referenceableSlide As New ReferenceableSlide(slide, node.Name, node.SectionNumber)
            If referenceableSlide.Guid = Guid.Empty Then referenceableSlide.Guid = Guid.NewGuid()
            Return referenceableSlide
        End Function

        Public Function GetSelection() As ISelection Implements ICrossReferenceHelper.GetSelection
            Return New SelectionWrapper(Engine.PowerPoint.Application.ActiveWindow.Selection)
        End Function
    End Class
End Namespace
