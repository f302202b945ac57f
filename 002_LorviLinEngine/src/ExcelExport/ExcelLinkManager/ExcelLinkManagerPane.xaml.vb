' WPF view for the Excel link manager, bound to the view model passed in.
Imports System.Windows.Controls

Namespace ExcelExport.ExcelLinkManager
    Public Class ExcelLinkManagerPane
        Public Sub New(excelLinkManagerViewModel As ExcelLinkManagerViewModel)
            InitializeComponent()
            DataContext = excelLinkManagerViewModel
        End Sub
    End Class
End Namespace
