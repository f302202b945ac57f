' Code-behind for the broken text exports window: it binds the given view model and scrolls the
' list with the mouse wheel.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports LorviLin.Engine.Tools.LorviLinTheme.Windows
Namespace ImportExcel.HideTextExports
    Public Class BrokenTextExportsWindow
        Inherits WpfWindow

        Friend Sub New(viewModel As BrokenTextExportsViewModel)
            DataContext = viewModel
            InitializeComponent()
        End Sub

        Private Sub ScrollViewer_PreviewMouseWheel(sender As Object, e As MouseWheelEventArgs)
            ' Subtracting Delta scrolls down when the wheel turns toward the user, which gives a
            ' negative Delta.
            ScrollViewer.ScrollToVerticalOffset(ScrollViewer.VerticalOffset - e.Delta)
        End Sub
    End Class
End Namespace
