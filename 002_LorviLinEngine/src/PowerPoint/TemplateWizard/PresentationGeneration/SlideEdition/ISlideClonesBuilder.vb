' Builds, asynchronously, a list of SlideClone from one slide clone part id and a set of shape
' part ids.
Namespace PowerPoint.TemplateWizard.PresentationGeneration.SlideEdition
    Public Interface ISlideClonesBuilder
        Function BuildClonesAsync(slideClonePartId As String, shapePartIds As IEnumerable(Of String)) As Task(Of List(Of SlideClone))

    End Interface
End Namespace
