' Window code-behind that sets its suggestion view model as DataContext before loading the XAML.
Imports System.Windows
Imports System.Windows.Controls

Namespace LibraryV2.UI.Pane.Views
Public Class SuggestionMessageWindow

    Friend Sub New(viewModel As ViewModels.SuggestionMessageViewModel)
        DataContext = viewModel
        Me.InitializeComponent()
    End Sub

End Class
End Namespace
