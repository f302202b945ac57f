' Advanced export dialog code-behind; DataContext is set before InitializeComponent, so XAML
' bindings resolve against the given view model.
Imports LorviLin.Engine.ImportExcel.AdvancedExport.ViewModels
Imports LorviLin.Engine.Tools.LorviLinTheme.Windows

Namespace ImportExcel.AdvancedExport.Views
Partial Public Class AdvancedExportWindow
  Inherits WpfWindow

  Friend Sub New(viewModel As AdvancedExportWindowViewModel)
    DataContext = viewModel
    InitializeComponent()

  End Sub
End Class
End Namespace
