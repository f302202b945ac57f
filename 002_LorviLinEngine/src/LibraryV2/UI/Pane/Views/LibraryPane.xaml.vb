Imports LorviLin.Engine.LibraryV2.UI.Pane.ViewModels

Namespace LibraryV2.UI.Pane.Views
    ''' <summary>
    ''' The library pane: the library tree above the items found.
    ''' </summary>
    Public Class LibraryPane
        Friend Sub New(viewModel As PaneViewModel)
            DataContext = viewModel
            InitializeComponent()
        End Sub
    End Class
End Namespace
