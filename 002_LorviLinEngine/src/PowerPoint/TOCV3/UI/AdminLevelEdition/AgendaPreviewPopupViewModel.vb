' Holds an agenda preview view model for an attached popup, together with a flag for closing it.
Imports LorviLin.Common.Wpf
Imports LorviLin.Engine.LibraryV2.UI.Pane.Views

Namespace PowerPoint.TOCV3.UI.AdminLevelEdition
Public Class AgendaPreviewPopupViewModel
    Inherits NotifyPropertyChangedBase
    Implements IAttachedPopupViewModel

    Public Sub New(preview As AgendaPreviewViewModel)
        Me.Preview = preview
    End Sub

    Public Property Preview As AgendaPreviewViewModel

    Public Property ShouldBeClosed As Boolean Implements IAttachedPopupViewModel.ShouldBeClosed

End Class
End Namespace
