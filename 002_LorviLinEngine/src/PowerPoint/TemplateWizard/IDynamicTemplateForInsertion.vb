' Describes a template to insert by its folder path, template name and single template file name.
Namespace PowerPoint.TemplateWizard
Public Interface IDynamicTemplateForInsertion
    ReadOnly Property TemplateFolderPath() As Common.Helpers.StructuredPath
    ReadOnly Property TemplateName() As String
    ReadOnly Property SingleTemplateFileName() As String
End Interface
End Namespace
