Imports LorviLin.Common.Helpers
Imports LorviLin.Common.SharePoint.Authentication
Imports LorviLin.Common.SharePoint.DocumentLibrary
Imports LorviLin.Engine.Config.AccountSettings.EffectiveSettings
Imports LorviLin.Engine.Config.ClientSettings
Imports LorviLin.Engine.LibraryV2.LibraryRoots

Namespace LibraryV2.Settings
    ''' <summary>
    ''' The library roots the user set, kept in the effective settings. Roots whose path is one of
    ''' the customization's default library locations are the default libraries.
    ''' </summary>
    Public Class LibraryRootsController
        Implements ILibraryRootsController

        Private ReadOnly _effectiveSettings As IEffectiveSettings

        Public Event LibraryRootsChanged() Implements ILibraryRootsController.LibraryRootsChanged

        Public Sub New(effectiveSettings As IEffectiveSettings)
            _effectiveSettings = effectiveSettings
        End Sub

        Public Function GetLibraryRoots() As IEnumerable(Of ILibraryRoot) Implements ILibraryRootsController.GetLibraryRoots
            Dim defaultPaths = GetDefaultLibraryLocations().Select(Function(location) location.UnexpandedPath).ToList
            Return If(_effectiveSettings.LibraryRoots, New List(Of LibraryRootSettings)).Select(
                Function(settings)
                    Dim libraryRoot = LibraryRootFactory.Build(settings.FriendlyName, settings.UnexpandedPath, settings.LibraryType)
                    libraryRoot.IsDefaultLibrary = defaultPaths.Contains(settings.UnexpandedPath, StringComparer.OrdinalIgnoreCase)
                    Return libraryRoot
                End Function).ToList
        End Function

        Public Sub SaveLibraryRoots(libraryRoots As IList(Of ILibraryRoot)) Implements ILibraryRootsController.SaveLibraryRoots
            _effectiveSettings.LibraryRoots = libraryRoots.Select(Function(root) New LibraryRootSettings(root.FriendlyName, root.UnexpandedPath, root.LibraryType)).ToList
            RaiseLibraryRootsChanged()
        End Sub

        Public Function GetAccessibleLibraryRoots() As IEnumerable(Of ILibraryRoot) Implements ILibraryRootsController.GetAccessibleLibraryRoots
            Return GetLibraryRoots().Where(Function(root) root.Accessibility.LibraryIsAccessible()).ToList
        End Function

        Public Function GetWriteableLibraryRoots() As IEnumerable(Of ILibraryRoot) Implements ILibraryRootsController.GetWriteableLibraryRoots
            Return GetAccessibleLibraryRoots().Where(Function(root) Not root.Accessibility.LibraryIsReadOnly()).ToList
        End Function

        Public Function HasDefaultLibraryRoot() As Boolean Implements ILibraryRootsController.HasDefaultLibraryRoot
            Return GetDefaultLibraryLocations().Any
        End Function

        ''' <summary>
        ''' The root holding that path; Nothing when none does.
        ''' </summary>
        Public Function GetLibraryRoot(storageUnitPath As StructuredPath) As ILibraryRoot Implements ILibraryRootsController.GetLibraryRoot
            Return GetLibraryRoots().FirstOrDefault(Function(root) storageUnitPath.Equals(root.Path) OrElse storageUnitPath.IsSubPathOf(root.Path))
        End Function

        Public Sub RaiseLibraryRootsChanged() Implements ILibraryRootsController.RaiseLibraryRootsChanged
            RaiseEvent LibraryRootsChanged()
        End Sub

        ''' <summary>
        ''' The SharePoint client signs in when a library is reached; once connected, the SharePoint
        ''' roots are read again by everyone listening.
        ''' </summary>
        Public Sub ConnectToSharePoint(reason As ReasonType) Implements ILibraryRootsController.ConnectToSharePoint
            If GetLibraryRoots().Any(Function(root) root.LibraryType = PathType.SharePoint OrElse root.LibraryType = PathType.SharePointOnPremises) Then
                RaiseLibraryRootsChanged()
            End If
        End Sub

        Private Shared Function GetDefaultLibraryLocations() As IEnumerable(Of LibraryRootSettings)
            Return If(ClientSettingsHelper.GetInstance()?.DefaultLibraryLocations, New List(Of LibraryRootSettings))
        End Function
    End Class
End Namespace
