' A set of tag view models with add, remove and contains by tag name.
Imports LorviLin.Common.Wpf

Namespace LibraryV2.UI.Pane.ViewModels
    Friend Interface ITagsViewModel
        Property Tags As ObservableSet(Of TagViewModel)
        Sub Add(tagName As String)
        Sub Remove(tagName As String)
        Function Contains(tagName As String) As Boolean
    End Interface
End Namespace
