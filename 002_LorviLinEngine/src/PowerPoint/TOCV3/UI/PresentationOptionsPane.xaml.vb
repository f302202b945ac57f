' Code-behind for the options pane, bound to the view model passed in.
Imports System.Windows.Controls
Imports LorviLin.Engine.Tools.UI

Namespace PowerPoint.TOCV3.UI
    Partial Public Class PresentationOptionsPane
        Public Sub New(viewModel As PresentationOptionsViewModel)
            InitializeComponent()
            DataContext = viewModel
        End Sub
    End Class
End Namespace
