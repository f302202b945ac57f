' Works out which of three states the library pane should show, from the library roots returned by
' a caller-supplied delegate. Roots hidden in the user settings are filtered out first. GetState
' checks for an empty visible set before checking accessibility, so the second check only runs
' when at least one root is visible.
Imports LorviLin.Engine.Config.LocalSettings
Imports LorviLin.Engine.LibraryV2.LibraryRoots

Namespace LibraryV2.UI.Pane.ViewModels
    ''' <summary>
    ''' Provides the presentation state of the Library Pane
    ''' </summary>
    Friend Class LibraryPaneStateProvider

        Private ReadOnly _libraryRootsGetter As GetLibraryRoot

        ''' <summary>
        ''' Lazily filtered, and the delegate runs again on every access, so each check re-reads the
        ''' roots and their visibility settings.
        ''' </summary>
        Private ReadOnly Property VisibleLibraries As IEnumerable(Of ILibraryRoot)
            Get
                Return _libraryRootsGetter().Where(AddressOf IsVisible)
            End Get
        End Property

        Private Shared Function IsVisible(libraryRoot As ILibraryRoot) As Boolean
            Return UserSettings.Instance.GetLibraryRootVisibility(libraryRoot)
        End Function

        Public Delegate Function GetLibraryRoot() As IEnumerable(Of ILibraryRoot)

        Public Sub New(libraryRootsGetter As GetLibraryRoot)
            _libraryRootsGetter = libraryRootsGetter
        End Sub

        Public Function GetState() As LibraryPaneState
            If HasNoLibrairies() Then
                Return LibraryPaneState.NoLibrary
            End If

            ' Only reached when there are visible roots. For example, two visible roots that both
            ' fail ShouldBeInTree give this state.
            If AreAllLibrariesConfiguredButNoneAccessible() Then
                Return LibraryPaneState.AllLibrariesConfiguredButNoneAccessible
            End If

            Return LibraryPaneState.AtLeastOneAccessibleLibrary
        End Function

        Private Function HasNoLibrairies() As Boolean
            Return Not VisibleLibraries.Any()
        End Function

        Private Function AreAllLibrariesConfiguredButNoneAccessible() As Boolean
            ' True when no visible root passes ShouldBeInTree. An empty set would also give true,
            ' but GetState rules that case out first.
            Return Not VisibleLibraries.Any(Function(library) library.Accessibility.ShouldBeInTree())
        End Function
    End Class
End Namespace
