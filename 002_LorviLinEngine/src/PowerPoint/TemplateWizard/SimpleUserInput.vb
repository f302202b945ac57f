' Holds a plain string as a wizard user input whose Ignored flag starts out False.
Namespace PowerPoint.TemplateWizard
    Public Class SimpleUserInput
        Implements WizardFields.IUserInput

        Public Property Value As String Implements WizardFields.IUserInput.Value
        Public Property Ignored As Boolean Implements WizardFields.IUserInput.Ignored

        Public Sub New(value As String)
            Me.Value = value
            Me.Ignored = False
        End Sub
    End Class
End Namespace
