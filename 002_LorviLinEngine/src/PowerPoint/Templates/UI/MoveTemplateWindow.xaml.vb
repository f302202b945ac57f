' Code-behind for the template move window; it sets the given view model as DataContext after
' InitializeComponent.
Imports LorviLin.Engine.PowerpointToolbox.Templates.UI
Imports LorviLin.Engine.Tools.LorviLinTheme.Windows

Namespace PowerPoint.Templates.UI
Public Class MoveTemplateWindow
    Inherits WpfWindow

    Sub New(viewModel As MoveTemplateViewModel)
        InitializeComponent()
        Me.DataContext = viewModel
    End Sub

End Class
End Namespace
