' Read side of a template repository: its name, whether order or default changed, template lookup
' and count, per-template new and modified checks, and access to deleted templates as TemplateDTO
' records.
Imports LorviLin.Engine.PowerpointToolbox.Templates

Namespace PowerPoint.Templates.Repositories
    Public Interface ITemplateRepositoryReader
        ReadOnly Property Name As String
        ReadOnly Property OrderHasChanged As Boolean
        ReadOnly Property DefaultHasChanged As Boolean

        Function GetAllTemplates() As IEnumerable(Of Template)

        Function GetTemplatesCount() As Integer

        Function GetTemplate(templateId As String) As Template

        Function HasTemplateBeenModified(templateId As String) As Boolean
        Function IsTemplateNew(templateId As String) As Boolean
        Function HasDeletedTemplate() As Boolean
        Function GetDeletedTemplates() As IEnumerable(Of TemplateDTO)

    End Interface
End Namespace
