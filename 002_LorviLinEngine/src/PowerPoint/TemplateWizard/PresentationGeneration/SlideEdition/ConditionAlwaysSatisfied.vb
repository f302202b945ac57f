Namespace PowerPoint.TemplateWizard.PresentationGeneration.SlideEdition
    ''' <summary>
    ''' The condition of a slide clone that has no DoNotGenerateIf: it always holds.
    ''' </summary>
    Public Class ConditionAlwaysSatisfied
        Implements ICondition

        Public Function IsSatisfied() As Boolean Implements ICondition.IsSatisfied
            Return True
        End Function
    End Class
End Namespace
