' Wraps a value of any type with a display name and a selection flag for a searchable list. The
' flag can be cleared directly or through UnselectCommand.
Imports System.Windows.Input
Imports LorviLin.Common.Wpf
Imports LorviLin.Engine.Tools.LorviLinTheme
Imports LorviLin.Engine.Tools.LorviLinTheme.Commands

Namespace LibraryV2.UI.Pane.ViewModels.ContentSources.Filters
    Public Class SelectableSearchableViewModel(Of T)
        Inherits NotifyPropertyChangedBase
        Implements ISelectableSearchableViewModel

        Public ReadOnly Property FriendlyName As String Implements ISelectableSearchableViewModel.FriendlyName
        Public ReadOnly Property Value As T

        Private _selected As Boolean = False

        ''' <summary>
        ''' The command sets Selected to False, which goes through the setter and therefore notifies
        ''' only when the item was selected.
        ''' </summary>
        Public Property UnselectCommand As ICommand = New ActionCommand(Sub() Selected = False, True, "Unselect") Implements ISelectableSearchableViewModel.UnselectCommand

        Public Property Selected As Boolean Implements ISelectableSearchableViewModel.Selected
            Get
                Return _selected
            End Get
            Set(value As Boolean)
                ' Assigning the current value again returns early, so no PropertyChanged event is
                ' raised for it.
                If value = _selected Then Return
                _selected = value
                NotifyPropertyChanged(NameOf(Selected))
            End Set
        End Property

        Public Sub New(friendlyName As String, value As T)
            ' The auto-property backing fields are assigned directly because both properties are
            ' read-only.
            _FriendlyName = friendlyName
            _Value = value
        End Sub
    End Class
End Namespace
