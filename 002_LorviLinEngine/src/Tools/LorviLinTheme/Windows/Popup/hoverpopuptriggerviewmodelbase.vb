' Base view model for elements that show a popup while hovered. The show command hands this
' object, as the popup source, to a displayer created for the given pane host. The hide command
' asks the displayer to close the popup unless it is fixed. Subclasses provide the popup content
' through GetPopupViewModel.
Imports System.Windows.Input
Imports LorviLin.Common.Wpf
Imports LorviLin.Engine.LibraryV2.UI.Pane
Imports LorviLin.Engine.LibraryV2.UI.Pane.Views
Imports LorviLin.Engine.LibraryV2.UI.Pane.ViewModels
Imports LorviLin.Engine.Tools.LorviLinTheme.Commands
Imports LorviLin.Engine.Tools.LorviLinTheme.Windows.Popup
Imports LorviLin.Engine.Tools.UI

Namespace Tools.LorviLinTheme.Windows.Popup

    Public MustInherit Class HoverPopupTriggerViewModelBase
        Inherits NotifyPropertyChangedBase
        Implements IPopupViewModelSource

        ''' <summary>
        ''' Called with this object passed as the source when the popup is shown.
        ''' </summary>
        Public MustOverride Function GetPopupViewModel() As IAttachedPopupViewModel Implements IPopupViewModelSource.GetPopupViewModel

        Public ReadOnly Property ShowPreviewCommand As ICommand = New ActionCommand(AddressOf ShowPopup, True, "Show popup on mouse enter")

        Public ReadOnly Property HidePreviewCommand As ICommand = New ActionCommand(AddressOf HidePopup, True, "Hide popup on mouse leave")

        Protected ReadOnly Property PaneHost As IPaneHost

        Public Sub New(paneHost As IPaneHost)
            Me.PaneHost = paneHost
            ' Each trigger owns its own displayer, tied to the same pane host.
            Me.AttachedPopupWindowDisplayer = New AttachedPopupWindowDisplayer(paneHost)
        End Sub

        Private Property AttachedPopupWindowDisplayer As AttachedPopupWindowDisplayer

        Private Sub ShowPopup()
            AttachedPopupWindowDisplayer.ShowNotFixedPopup(Me)
        End Sub

        Protected Sub HidePopup()
            ' A popup that has become fixed stays open when the mouse leaves.
            AttachedPopupWindowDisplayer.ClosePopupIfNotFixed()
        End Sub
    End Class
End Namespace
