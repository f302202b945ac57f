' Code-behind for the success pane that binds the given success view model as its data context.
Imports System.Windows.Controls

Namespace PowerPoint.ConversionTools.Success
    Public Class SuccessPane
        Inherits System.Windows.Controls.UserControl
        Public Sub New(successViewModel As SuccessViewModel)
            InitializeComponent()
            DataContext = successViewModel
        End Sub
    End Class
End Namespace
