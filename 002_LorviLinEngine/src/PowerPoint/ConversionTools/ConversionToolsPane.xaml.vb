' Code-behind for the conversion-tools pane that binds the given view model as its data context.
Imports System.Windows.Controls

Namespace PowerPoint.ConversionTools
    Public Class ConversionToolsPane
        Inherits System.Windows.Controls.UserControl

        Public Sub New(tabsViewModel As ConversionToolsViewModel)
            InitializeComponent()
            DataContext = tabsViewModel
        End Sub
    End Class
End Namespace
