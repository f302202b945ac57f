' WPF window whose XAML bindings read from the supplied view model.
Imports System.Windows.Controls
Imports LorviLin.Engine.Tools.LorviLinTheme.Windows

Namespace PowerPoint.Integrator.SampleDocument
Public Class SampleDocument
    Inherits WpfWindow

	Friend Sub New(viewModel As SampleDocumentViewModel)
		' Set before InitializeComponent, so elements built from XAML inherit it immediately.
		DataContext = viewModel

		InitializeComponent()
	End Sub

End Class
End Namespace
