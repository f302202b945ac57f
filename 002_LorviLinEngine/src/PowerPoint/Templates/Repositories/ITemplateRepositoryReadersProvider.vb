' Returns every template repository reader as one sequence.
Namespace PowerPoint.Templates.Repositories
    Public Interface ITemplateRepositoryReadersProvider
        Function GetAllReaders() As IEnumerable(Of ITemplateRepositoryReader)
    End Interface
End Namespace
