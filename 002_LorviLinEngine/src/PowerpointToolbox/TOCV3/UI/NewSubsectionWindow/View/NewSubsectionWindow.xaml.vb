' Code-behind for the new-subsection dialog, bound to its view model.
Namespace PowerpointToolbox.TOCV3.UI.NewSubsectionWindow.View
Public Class NewSubsectionWindow
    Sub New(viewModel As ViewModel.NewSubsectionWindowViewModel)

        ' The data context is set before InitializeComponent, so bindings resolve against the view
        ' model.
        DataContext = viewModel
        Me.InitializeComponent()
    End Sub
End Class
End Namespace
