Namespace PowerPoint.Integrator.CustomColors
Public Class CustomColorWindow
Public Sub New(viewModel As CustomColorsViewModel)

    DataContext = viewModel
    ' Setting DialogResult closes the window and makes ShowDialog return True.
    AddHandler viewModel.CloseOk, Sub() DialogResult = True

    ' Cet appel est requis par la conception.
    InitializeComponent()

End Sub
End Class
End Namespace
