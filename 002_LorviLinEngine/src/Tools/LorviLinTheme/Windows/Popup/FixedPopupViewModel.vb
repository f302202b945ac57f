' Wraps another popup view model to give it a close command. ShouldBeClosed has no state of its
' own: it reads and writes the wrapped model's value and raises the change notification on this
' wrapper.
Imports System.Windows.Input
Imports LorviLin.Common.Wpf
Imports LorviLin.Engine.LibraryV2.UI.Pane.Views
Imports LorviLin.Engine.Tools.LorviLinTheme.Commands

Namespace Tools.LorviLinTheme.Windows.Popup
    Friend Class FixedPopupViewModel
        Inherits NotifyPropertyChangedBase
        Implements IAttachedPopupViewModel

        Public ReadOnly Property PopupViewModel As IAttachedPopupViewModel

        Public Property CloseCommand As ICommand

        Public Property ShouldBeClosed As Boolean Implements IAttachedPopupViewModel.ShouldBeClosed
            Get
                Return PopupViewModel.ShouldBeClosed
            End Get
            Set
                PopupViewModel.ShouldBeClosed = Value
                ' The notification names this wrapper's property, so bindings to the wrapper see
                ' the change.
                NotifyPropertyChanged(NameOf(ShouldBeClosed))
            End Set
        End Property

        Public Sub New(volatilePopupViewModel As IAttachedPopupViewModel)
            ' Closing only sets ShouldBeClosed to true instead of touching a window directly.
            CloseCommand = New ActionCommand(AddressOf CloseWindow, True, "Close Item Hover Popup")
            PopupViewModel = volatilePopupViewModel
        End Sub

        Private Sub CloseWindow()
            ShouldBeClosed = True
        End Sub
    End Class
End Namespace
