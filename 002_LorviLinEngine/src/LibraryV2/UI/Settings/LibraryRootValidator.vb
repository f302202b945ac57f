Imports LorviLin.Common.Extensions
Imports LorviLin.Common.Helpers
Imports SettingsMessages = LorviLin.Common.Language.Messages.LibraryV2.Settings

Namespace LibraryV2.UI.Settings
    ''' <summary>
    ''' Checks a library entry against the other entries: a name that is given and unique, a path
    ''' that is given, valid, unique, and neither inside nor around another library's path. A
    ''' failed check records its message under the property and throws it (ValidationErrors.Set).
    ''' </summary>
    Public Class LibraryRootValidator
        Private ReadOnly _libraryRoot As IValidatableLibraryRoot
        Private ReadOnly _otherLibraryRoots As Func(Of IEnumerable(Of IValidatableLibraryRoot))

        Public ReadOnly Property ValidationErrors As ValidationErrors

        Public Sub New(libraryRoot As IValidatableLibraryRoot, otherLibraryRoots As Func(Of IEnumerable(Of IValidatableLibraryRoot)), signalErrorsChanged As Action)
            _libraryRoot = libraryRoot
            _otherLibraryRoots = otherLibraryRoots
            ValidationErrors = New ValidationErrors(signalErrorsChanged)
        End Sub

        ''' <summary>
        ''' True when the entry's current name and path both pass.
        ''' </summary>
        Public Function Validate() As Boolean
            Try
                ValidateFriendlyName(_libraryRoot.FriendlyName)
                ValidatePath(If(_libraryRoot.Path, String.Empty).ToStructuredPath())
                Return True
            Catch
                Return False
            End Try
        End Function

        Public Sub ValidateFriendlyName(friendlyName As String)
            Dim propertyName = NameOf(IValidatableLibraryRoot.FriendlyName)
            If String.IsNullOrWhiteSpace(friendlyName) Then ValidationErrors.Set(propertyName, SettingsMessages.NameMustBeNotEmpty)
            If _otherLibraryRoots().Any(Function(other) String.Equals(other.FriendlyName?.Trim(), friendlyName.Trim(), StringComparison.OrdinalIgnoreCase)) Then
                ValidationErrors.Set(propertyName, SettingsMessages.NameMustBeUnique)
            End If
            ValidationErrors.Clear(propertyName)
        End Sub

        Public Sub ValidatePath(path As StructuredPath)
            Dim propertyName = NameOf(IValidatableLibraryRoot.Path)
            If String.IsNullOrWhiteSpace(path?.PathAsString) Then ValidationErrors.Set(propertyName, SettingsMessages.PathMustBeNotEmpty)
            If Not path.IsValid() Then ValidationErrors.Set(propertyName, SettingsMessages.PathMustBeValid)
            Dim otherPaths = _otherLibraryRoots().Where(Function(other) Not String.IsNullOrWhiteSpace(other.Path)).Select(Function(other) other.Path.ToStructuredPath()).ToList()
            If otherPaths.Any(Function(other) other.Equals(path)) Then ValidationErrors.Set(propertyName, SettingsMessages.PathMustBeUnique)
            If otherPaths.Any(Function(other) path.IsSubPathOf(other) OrElse other.IsSubPathOf(path)) Then
                ValidationErrors.Set(propertyName, SettingsMessages.PathIsContainedInAnother)
            End If
            ValidationErrors.Clear(propertyName)
        End Sub
    End Class
End Namespace
