' A source that provides an attached popup view model.
Imports LorviLin.Engine.LibraryV2.UI.Pane.Views

Namespace LibraryV2.UI.Pane.ViewModels
    Public Interface IPopupViewModelSource

        Function GetPopupViewModel() As IAttachedPopupViewModel

    End Interface
End Namespace
