' Code-behind for the activation window. It binds to its view model and hides or shows itself as
' the view model moves through an activation request.
Imports LorviLin.Engine.Activation.UI.ViewModels

Namespace Activation.UI.Views

    Public Class ActivationScreen

        Private ReadOnly _viewModel As ActivationScreenViewModel

        Friend Sub New(viewModel As ActivationScreenViewModel)
            MyBase.New(False)
            InitializeComponent()
            _viewModel = viewModel
            DataContext = viewModel
            ' The window steps out of sight just before a request is sent and reappears if the
            ' view model asks for a retry.
            AddHandler _viewModel.BeforeSendActivationRequest, AddressOf Hide
            AddHandler _viewModel.RetryActivationRequest, AddressOf Show
        End Sub
    End Class
End Namespace
