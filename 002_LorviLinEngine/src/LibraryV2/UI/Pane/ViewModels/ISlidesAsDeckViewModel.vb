' Views slides as a single deck, with a settable deck and a hide command.
Imports System.Windows.Input
Imports LorviLin.Engine.LibraryV2.UI.Pane.ViewModels.ItemViewModels

Namespace LibraryV2.UI.Pane.ViewModels
    Public Interface ISlidesAsDeckViewModel
        ReadOnly Property HideViewCommand As ICommand
        Property SlidesAsDeck As PowerpointSlideDeckItemViewModel
    End Interface
End Namespace
