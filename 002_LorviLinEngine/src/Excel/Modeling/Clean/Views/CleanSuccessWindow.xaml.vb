' Code-behind for the success window; it assigns the view model as DataContext before
' InitializeComponent loads the XAML.
Imports LorviLin.Common
Imports LorviLin.Engine.Excel.Modeling.Clean.ViewModels

Namespace Excel.Modeling.Clean.Views
    ''' <summary>
    ''' Interaction logic for CleanSuccessWindow.xaml
    ''' </summary>
    Public Class CleanSuccessWindow
#Region "Ctor"
        Friend Sub New(viewModel As CleanSuccessWindowViewModel)
            DataContext = viewModel

            InitializeComponent()
        End Sub
#End Region
    End Class
End Namespace
