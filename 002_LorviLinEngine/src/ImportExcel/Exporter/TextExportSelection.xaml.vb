' Code-behind for a WPF window whose data context is set to its view model before the markup
' loads.
Imports System.Windows
Imports System.Windows.Controls
Imports LorviLin.Engine.Tools.LorviLinTheme.Windows
Imports LorviLin.Common
Namespace ImportExcel.Exporter
    Partial Public Class TextExportSelection
        Inherits WpfWindow

        Friend Sub New(viewModel As TextExportSelectionViewModel)
            Me.DataContext = viewModel
            Me.InitializeComponent()
        End Sub
    End Class

End Namespace
