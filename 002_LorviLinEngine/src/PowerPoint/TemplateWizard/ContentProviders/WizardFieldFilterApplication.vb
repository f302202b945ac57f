' Two-way switch telling whether a wizard field filter is applied or ignored.
Namespace PowerPoint.TemplateWizard.ContentProviders
    Public Enum WizardFieldFilterApplication
        ApplyFilter
        IgnoreFilter
    End Enum
End Namespace
