' Selects library roots that can be used for templates, and prunes a folder of subfolders that no
' longer belong to any library root. Both selection methods pass the controller's accessible or
' writeable roots through one shared filter. That filter drops suggestions libraries and roots
' whose friendly name fails file-system name validation. Pruning instead compares against every
' root the controller returns, matching each subfolder name to a root path through the injected
' mapping helper.
Imports LorviLin.Common
Imports LorviLin.Common.Extensions
Imports LorviLin.Common.FileOrFolder
Imports LorviLin.Engine.LibraryV2.LibraryRoots
Imports LorviLin.Engine.LibraryV2.Settings
Imports LorviLin.Engine.LibraryV2.Suggestions
Imports LorviLin.Engine.PowerPoint.Templates.Repositories

Namespace Config.UpdateSystem.ConfigurationFromLibraries.Templates

    Public Class TemplateLibraryRootsHelper
        Private ReadOnly _libraryRootsController As ILibraryRootsController
        Private ReadOnly _mapping As ILibraryRootsToTemplateFolderMappingHelper

        Public Sub New(libraryRootsController As ILibraryRootsController, mapping As ILibraryRootsToTemplateFolderMappingHelper)
            _libraryRootsController = libraryRootsController
            _mapping = mapping
        End Sub

        Friend Function GetAccessibleLibraryRootsCompatibleWithTemplates() As IEnumerable(Of ILibraryRoot)
            Return GetCompatibleLibraryRoots(_libraryRootsController.GetAccessibleLibraryRoots())
        End Function

        Friend Function GetWriteableLibraryRootsCompatibleWithTemplates() As IEnumerable(Of ILibraryRoot)
            Return GetCompatibleLibraryRoots(_libraryRootsController.GetWriteableLibraryRoots())
        End Function

        ''' <summary>
        ''' The filter is lazy: roots are tested only when the caller enumerates the result, and
        ''' again on each later enumeration.
        ''' </summary>
        Private Shared Function GetCompatibleLibraryRoots(libraryRoots As IEnumerable(Of ILibraryRoot)) As IEnumerable(Of ILibraryRoot)
            Return libraryRoots _
                .Where(Function(root) Not root.IsSuggestionsLibrary() AndAlso HasFriendlyNameCompliantWithFileSystem(root))
        End Function

        Private Shared Function HasFriendlyNameCompliantWithFileSystem(root As ILibraryRoot) As Boolean
            ' A new validator is created per root, and a root passes only when its FriendlyName is
            ' valid as a file-system name.
            Dim validateLibraryRootName As New PathAndNameValidation.FileSystemNameValidator()
            Return validateLibraryRootName.Validate(root.FriendlyName).IsValid
        End Function

        Public Sub RemoveDeletedLibraryRootsFromFolder(folder As LocalFolder)
            Dim libraryRoots = _libraryRootsController.GetLibraryRoots()
            ' Deletes each immediate subfolder whose name matches no root path, so if the
            ' controller returns no roots, every subfolder is deleted.
            folder.EnumerateFolders("*").
                Where(Function(f) Not libraryRoots.Any(
                          Function(root) _mapping.RootMatchesRepositoryFolderName(root.Path.PathAsString, f.Name))).
                ForEach(Sub(f) f.Delete())
        End Sub

    End Class

End Namespace
