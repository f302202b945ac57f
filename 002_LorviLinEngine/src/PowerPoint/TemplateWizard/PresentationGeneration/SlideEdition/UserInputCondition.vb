' Condition that holds when the user input's value equals the stored value. The input is read on
' every IsSatisfied call, so the result follows later changes to the input.
Imports LorviLin.Engine.PowerPoint.TemplateWizard.WizardFields

Namespace PowerPoint.TemplateWizard.PresentationGeneration.SlideEdition
    Public Class UserInputCondition
        Implements ICondition

        Private ReadOnly _userInput As IUserInput
        Private ReadOnly _value As String

        Public Function IsSatisfied() As Boolean Implements ICondition.IsSatisfied
            Return _userInput.Value = _value
        End Function

        Public Sub New(userInput As IUserInput, inputValue As String)
            _userInput = userInput
            _value = inputValue
        End Sub
    End Class
End Namespace
