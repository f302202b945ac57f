' Holds a settable observable collection of saved search view models.
Imports System.Collections.ObjectModel

Namespace LibraryV2.UI.Pane.ViewModels.ContentSources.SavedSearches
    Public Interface ISavedSearchesViewModel
        Property SavedSearches As ObservableCollection(Of SavedSearchViewModel)
    End Interface
End Namespace
