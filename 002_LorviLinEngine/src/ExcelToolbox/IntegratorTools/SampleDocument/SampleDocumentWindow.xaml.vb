' A WPF window that gets its view model as DataContext before InitializeComponent loads its XAML.
Namespace ExcelToolbox.IntegratorTools.SampleDocument
	Partial Public Class SampleDocumentWindow

#Region "Constructor"
		Friend Sub New(viewModel As SampleDocumentViewModel)
			MyBase.New()

			DataContext = viewModel

			Me.InitializeComponent()
		End Sub
#End Region

	End Class
End Namespace
