' WPF window for inserting new sections that binds to the given view model, which is set as its
' DataContext before InitializeComponent loads the markup.
Imports System.Windows
Imports LorviLin.Engine.PowerpointToolbox.TOCV3.UI.NewSectionWindow.ViewModel
Imports LorviLin.Engine.Tools.LorviLinTheme.Windows

Namespace PowerpointToolbox.TOCV3.UI.NewSectionWindow.View
    Public Class NewSectionWindow : Inherits WpfWindow
        Public Sub New(viewModel As NewSectionWindowViewModel)
            DataContext = viewModel
            InitializeComponent()
        End Sub

    End Class
End Namespace
