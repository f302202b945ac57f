' A list entry with a key string and a display name.
Namespace PowerPoint.TemplateWizard.ContentProviders
    Public Interface IWizardListItem
        ReadOnly Property KeyString As String
        ReadOnly Property DisplayName As String
    End Interface
End Namespace
