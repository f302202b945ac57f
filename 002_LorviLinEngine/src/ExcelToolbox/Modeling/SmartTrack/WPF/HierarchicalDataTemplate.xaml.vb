' Code-behind that only loads the hierarchical data template's XAML.
Imports System.Windows

Namespace ExcelToolbox.Modeling.SmartTrack.WPF

	Partial Public Class HierarchicalDataTemplate

		Public Sub New()
			InitializeComponent()
		End Sub
	End Class
End Namespace
