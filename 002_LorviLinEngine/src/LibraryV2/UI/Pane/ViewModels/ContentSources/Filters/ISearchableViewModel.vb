' Provides a friendly display name for a searchable view model.
Namespace LibraryV2.UI.Pane.ViewModels.ContentSources.Filters
    Public Interface ISearchableViewModel
        ReadOnly Property FriendlyName As String
    End Interface
End Namespace
