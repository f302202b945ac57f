' Binds to the given view model and closes itself once the send command raises SendButtonClicked.
Namespace Tools.UI.Error
    Public Class UnmanagedErrorWindow

        Dim ReadOnly _viewModel As UnmanagedErrorViewModel

        Friend Sub New(viewModel As UnmanagedErrorViewModel)
            _viewModel = viewModel
            DataContext = viewModel

            AddHandler _viewModel.SendButtonClicked, AddressOf Close
            InitializeComponent()
        End Sub

    End Class
End Namespace
