' A themed window that shows a SuccessViewModel; only code in this assembly can construct it.
Imports System.Windows
Imports LorviLin.Engine.Tools.LorviLinTheme
Imports LorviLin.Engine.Tools.LorviLinTheme.Windows
Imports LorviLin.Engine.Tools.LorviLinTheme.Windows.Success

Namespace Tools.LorviLinTheme.Windows
Public Class SuccessWindow
    Inherits WpfWindow

    Friend Sub New(viewModel As SuccessViewModel)
        ' Set before InitializeComponent so bindings find the view model as the XAML loads.
        DataContext = viewModel
        InitializeComponent()
    End Sub

End Class
End Namespace
