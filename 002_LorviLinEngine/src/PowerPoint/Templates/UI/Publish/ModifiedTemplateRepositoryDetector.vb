' Decides which template repositories have something to publish and lists the templates involved.
' A repository counts as modified when it has a deleted template, a template reported new or
' modified by ID, a changed order or a changed default. The checks stop at the first one that
' holds. The template lists come back as deferred queries that are evaluated only when enumerated.
Namespace PowerPoint.Templates.UI.Publish

    Public Class ModifiedTemplateRepositoryDetector

        Public Sub New()

        End Sub

        ''' <summary>
        ''' Keeps the input order and returns a new list of only the modified repositories.
        ''' </summary>
        Public Function GetModifiedRepositories(templateRepositories As IEnumerable(Of Repositories.ITemplateRepositoryReader)) As List(Of Repositories.ITemplateRepositoryReader)
            Return templateRepositories.Where(AddressOf IsModified).ToList()
        End Function

        Public Function IsModified(repository As Repositories.ITemplateRepositoryReader) As Boolean
            Return repository.HasDeletedTemplate() OrElse GetNewOrModifiedTemplatesToPublish(repository).Any() OrElse repository.OrderHasChanged OrElse repository.DefaultHasChanged
        End Function

        Public Function GetNewOrModifiedTemplatesToPublish(repository As Repositories.ITemplateRepositoryReader) As IEnumerable(Of LorviLin.Engine.PowerpointToolbox.Templates.Template)
            Return repository.GetAllTemplates().Where(Function(template) repository.IsTemplateNew(template.ID) OrElse
                                                                             repository.HasTemplateBeenModified(template.ID))
        End Function

        Public Function GetDeletedTemplatesToPublish(repository As Repositories.ITemplateRepositoryReader) As IEnumerable(Of PowerpointToolbox.Templates.TemplateDTO)
            Return repository.GetDeletedTemplates()
        End Function
    End Class
End Namespace
