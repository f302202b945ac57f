' A popup view model flag telling whether it should be closed.
Option Strict On
Option Explicit On

Namespace LibraryV2.UI.Pane.Views
    Public Interface IAttachedPopupViewModel
        Property ShouldBeClosed As Boolean
    End Interface
End Namespace
