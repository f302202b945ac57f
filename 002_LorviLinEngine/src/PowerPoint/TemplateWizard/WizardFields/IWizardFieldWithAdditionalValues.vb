' Exposes values beyond the main one, keyed by id.
Namespace PowerPoint.TemplateWizard.WizardFields
    Public Interface IWizardFieldWithAdditionalValues
        Function GetAdditionalValuesById() As Dictionary(Of String, String)
    End Interface
End Namespace
