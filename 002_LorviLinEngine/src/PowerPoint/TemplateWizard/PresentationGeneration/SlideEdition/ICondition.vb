' A single test with no arguments that answers true or false.
Namespace PowerPoint.TemplateWizard.PresentationGeneration.SlideEdition
    Public Interface ICondition
        Function IsSatisfied() As Boolean
    End Interface
End Namespace
