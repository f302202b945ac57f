''' <summary>
''' Shows the welcome window, with its bindings resolved against the supplied onboarding view model.
''' </summary>
Public Class WelcomeWindow
    Public Sub New(viewmodel As Onboarding.ViewModel.WelcomeWindowViewModel)

        InitializeComponent()
        Me.DataContext = viewmodel
    End Sub
End Class
