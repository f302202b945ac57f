' Relates library root URLs to template folder names: tests a root against a folder name and
' derives a folder name from a path.
Namespace PowerPoint.Templates.Repositories
    Public Interface ILibraryRootsToTemplateFolderMappingHelper
        Function RootMatchesRepositoryFolderName(rootUrl As String, repositoryFolderName As String) As Boolean
        Function GetTemplateFolderNameForRoot(path As String) As String
    End Interface
End Namespace
