' Holds the state of a dependent slide-deck view: whether it is shown and which
' PowerpointSlideDeckItemViewModel it presents, plus a command that closes it. Running
' HideViewCommand first clears DisplayDependent, which notifies bindings, and then raises
' HideViewEvent with the current deck so a listener can react. Unlike the linked-slides view
' model, the deck reference is left in place after hiding.
Imports System.Windows.Input
Imports LorviLin.Common.Wpf
Imports LorviLin.Engine.LibraryV2.UI.Pane.ViewModels.ItemViewModels
Imports LorviLin.Engine.Tools.LorviLinTheme.Commands

Namespace LibraryV2.UI.Pane.ViewModels.DependentItems
    Public Class SourceSlideAsDeckViewModel
        Inherits NotifyPropertyChangedBase
        Implements ISlidesAsDeckViewModel

        Private _displayDependent As Boolean

        Private _slidesAsDeck As PowerpointSlideDeckItemViewModel

        Public Sub New()
            Me.HideViewCommand = New ActionCommand(AddressOf HideView, True, "Library Hide Sources")
        End Sub

        Public Property DisplayDependent As Boolean
            Get
                Return _displayDependent
            End Get
            Set
                ' The equality guard stops bindings from getting a change notification when the
                ' value set is the same as the one already held.
                If value = _displayDependent Then Return
                _displayDependent = value
                NotifyPropertyChanged(NameOf(DisplayDependent))
            End Set
        End Property

        Public ReadOnly Property HideViewCommand As ICommand Implements ISlidesAsDeckViewModel.HideViewCommand

        Private Sub HideView()
            DisplayDependent = False
            RaiseEvent HideViewEvent(_slidesAsDeck)
        End Sub

        Public Event HideViewEvent(sourceItem As PowerpointSlideDeckItemViewModel)

        Public Property SlidesAsDeck As PowerpointSlideDeckItemViewModel Implements ISlidesAsDeckViewModel.SlidesAsDeck
            Get
                Return _slidesAsDeck
            End Get
            Set
                _slidesAsDeck = Value
                NotifyPropertyChanged(NameOf(SlidesAsDeck))
            End Set
        End Property
    End Class
End Namespace
