' A user's string value plus a flag marking it as ignored.
Namespace PowerPoint.TemplateWizard.WizardFields
    Public Interface IUserInput
        Property Value As String
        Property Ignored As Boolean
    End Interface
End Namespace
