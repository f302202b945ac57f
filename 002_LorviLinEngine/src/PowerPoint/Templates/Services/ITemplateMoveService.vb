' Moves a template, by id, from a source repository to a destination repository, both passed as
' objects.
Imports LorviLin.Engine.PowerPoint.Templates.Repositories

Namespace PowerPoint.Templates.Services
    Public Interface ITemplateMoveService
        Sub Move(templateId As String, sourceRepository As ITemplateRepository, destinationRepository As ITemplateRepository)
    End Interface
End Namespace
