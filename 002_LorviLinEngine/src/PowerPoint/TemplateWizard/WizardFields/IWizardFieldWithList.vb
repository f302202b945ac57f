' A wizard field whose list reports its update state as a FieldUpdateStatus.
Namespace PowerPoint.TemplateWizard.WizardFields
    Public Interface IWizardFieldWithList
        Inherits IWizardField

        ReadOnly Property Update As FieldUpdateStatus

    End Interface
End Namespace
