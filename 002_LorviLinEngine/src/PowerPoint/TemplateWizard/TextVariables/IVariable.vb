' Minimal variable contract: it only reports whether it is valid.
Namespace PowerPoint.TemplateWizard.TextVariables
    Public Interface IVariable
        ReadOnly Property IsValid As Boolean
    End Interface
End Namespace
