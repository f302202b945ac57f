' A wizard field extends IUserInput with an id, a label, an optional flag and its
' IContentProvider, and creates its own WizardFieldViewModel.
Imports LorviLin.Engine.PowerPoint.TemplateWizard.ContentProviders
Imports LorviLin.Engine.PowerPoint.TemplateWizard.UI.ViewModel

Namespace PowerPoint.TemplateWizard.WizardFields
    Public Interface IWizardField
        Inherits IUserInput
        ReadOnly Property Id As String
        ReadOnly Property Label As String
        ReadOnly Property ContentProvider() As IContentProvider
        ReadOnly Property IsOptional() As Boolean
        Function CreateViewModel() As WizardFieldViewModel
    End Interface
End Namespace
