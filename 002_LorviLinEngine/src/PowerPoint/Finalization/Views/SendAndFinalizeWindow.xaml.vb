' One window serves both Send and Finalize. DataContext is set before InitializeComponent, so
' bindings find the view model from the start.
Imports LorviLin.Engine.PowerPoint.Finalization.ViewModels
Namespace PowerPoint.Finalization.Views

Public Class SendAndFinalizeWindow

    Friend Sub New(viewModel As SendAndFinalizeWindowViewModelBase)
        Me.DataContext = viewModel
        InitializeComponent()
    End Sub
End Class
End Namespace
