' A pre-search result carrying a name and a domain.
Option Strict On
Option Explicit On

Namespace LibraryV2.UI.Pane.ViewModels.ContentSources
    Public Interface IPreSearchResult
        ReadOnly Property Name As String
        ReadOnly Property Domain As String
    End Interface
End Namespace
