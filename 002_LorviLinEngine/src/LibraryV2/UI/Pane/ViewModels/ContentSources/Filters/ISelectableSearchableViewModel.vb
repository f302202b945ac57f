Imports System.Windows.Input

Namespace LibraryV2.UI.Pane.ViewModels.ContentSources.Filters
    ''' <summary>
    ''' A named entry of a searchable list that can be selected and unselected.
    ''' </summary>
    Public Interface ISelectableSearchableViewModel
        ReadOnly Property FriendlyName As String
        Property UnselectCommand As ICommand
        Property Selected As Boolean
    End Interface
End Namespace
