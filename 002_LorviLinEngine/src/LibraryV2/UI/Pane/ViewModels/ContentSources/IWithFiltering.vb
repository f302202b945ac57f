' Gives access to the filters view model of a content source.
Option Strict On
Option Explicit On

Namespace LibraryV2.UI.Pane.ViewModels.ContentSources
    Public Interface IWithFiltering
        ReadOnly Property ContentSourceFiltersViewModel As ContentSourceFiltersViewModel
    End Interface
End Namespace
