' A selectable view model with change notification, a Selected flag and an unselect command.
Imports System.ComponentModel
Imports System.Windows.Input

Namespace LibraryV2.UI.Pane.ViewModels.ContentSources.Filters
    Public Interface ISelectableViewModel
        Inherits INotifyPropertyChanged

        Property UnselectCommand As ICommand
        Property Selected As Boolean
    End Interface
End Namespace
