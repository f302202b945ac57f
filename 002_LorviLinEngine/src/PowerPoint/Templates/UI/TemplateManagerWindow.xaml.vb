' Code-behind for the template manager window: it exposes the view model through ViewModel and
' sets DataContext before InitializeComponent runs.
Imports LorviLin.Engine.PowerpointToolbox.Templates.UI
Imports LorviLin.Engine.Tools.LorviLinTheme.Windows

Namespace PowerPoint.Templates.UI
Public Class TemplateManagerWindow
    Inherits WpfWindow
    Public ReadOnly Property ViewModel As TemplateManagerViewModel

    Sub New(viewModel As TemplateManagerViewModel)
        Me.ViewModel = viewModel
        Me.DataContext = ViewModel
        InitializeComponent()
    End Sub

End Class
End Namespace
