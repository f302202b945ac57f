' Code-behind for the clean window: it sets the view model as DataContext before
' InitializeComponent and exposes a Button field declared WithEvents for event handling.
Imports LorviLin.Common
Imports System.Windows.Controls
Imports LorviLin.Engine.Excel.Modeling.Clean.ViewModels

Namespace Excel.Modeling.Clean.Views
    ''' <summary>
    ''' Interaction logic for CleanWindow.xaml
    ''' </summary>
    Public Class CleanWindow

#Region "Properties"
        Friend WithEvents Button As Button
#End Region

#Region "Ctor"
        Friend Sub New(viewModel As CleanWindowViewModel)
            DataContext = viewModel

            InitializeComponent()
        End Sub
#End Region

    End Class
End Namespace
