' Gives access to every template repository and all their templates, fetches a repository by name
' or creates it, and exposes a RepositoryCreated event.
Imports LorviLin.Engine.PowerpointToolbox.Templates

Namespace PowerPoint.Templates.Repositories
    Public Interface ITemplateRepositoriesProvider

        Event RepositoryCreated()
        Function GetAllTemplates() As IEnumerable(Of Template)
        Function GetAllRepositories() As IEnumerable(Of ITemplateRepository)

        Function GetOrCreate(name As String) As ITemplateRepository

    End Interface
End Namespace
