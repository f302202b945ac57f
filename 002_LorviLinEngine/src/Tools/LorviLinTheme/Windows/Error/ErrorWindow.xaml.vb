' Error window whose DataContext is set before InitializeComponent, either to a newly built
' ErrorViewModel or to any IErrorViewModel the caller supplies.
Imports System.Windows

Namespace Tools.LorviLinTheme.Windows.Error
    Partial Public Class ErrorWindow
        Inherits Window

        Public Sub New(title As String, details As String)
            DataContext = New ErrorViewModel(title, details)
            InitializeComponent()
        End Sub

        Public Sub New(errorViewModel As IErrorViewModel)
            DataContext = errorViewModel
            InitializeComponent()
        End Sub
    End Class
End Namespace
