Namespace PowerPoint.TemplateWizard.PresentationGeneration.SlideEdition
    ''' <summary>
    ''' Holds when the wrapped condition does not.
    ''' </summary>
    Public Class ReverseCondition
        Implements ICondition

        Private ReadOnly _condition As ICondition

        Public Sub New(condition As ICondition)
            _condition = condition
        End Sub

        Public Function IsSatisfied() As Boolean Implements ICondition.IsSatisfied
            Return Not _condition.IsSatisfied()
        End Function
    End Class
End Namespace
