' Shows the advanced settings window bound to the given view model, which is set as DataContext
' before the XAML is loaded.
Imports LorviLin.Engine.Tools.LorviLinTheme.Windows

Namespace PowerpointToolbox.ShapeManipulation.ShapeOrganizer.UI
    Partial Public Class AdvancedSettingsWindow
        Inherits WpfWindow

        Friend Sub New(viewModel As AdvancedSettingsViewModel)
            Me.DataContext = viewModel
            InitializeComponent()
        End Sub

    End Class
End Namespace
