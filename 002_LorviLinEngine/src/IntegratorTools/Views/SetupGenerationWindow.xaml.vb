Imports LorviLin.Engine.IntegratorTools.ViewModels

Namespace IntegratorTools.Views
Public Class SetupGenerationWindow
    ''' <summary>
    ''' The caller supplies and keeps the view model; this window only binds it.
    ''' </summary>
    Public Sub New(viewModel As SetupGenerationViewModel)

        DataContext = viewModel
        ' This call is required by the designer.
        InitializeComponent()

    End Sub
End Class
End Namespace
