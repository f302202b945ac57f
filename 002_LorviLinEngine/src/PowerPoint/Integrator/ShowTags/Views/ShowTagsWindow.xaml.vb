Imports LorviLin.Engine.Tools.LorviLinTheme.Windows
Imports LorviLin.Engine.PowerPoint.Integrator.ShowTags.ViewModels

Namespace PowerPoint.Integrator.ShowTags.Views
    ''' <summary>
    ''' The tags of the presentation, slides and shapes around the selection, to read and edit.
    ''' </summary>
    Public Class ShowTagsWindow
        Inherits WpfWindow

        Public Sub New(viewModel As ShowTagsWindowViewModel)
            InitializeComponent()
            DataContext = viewModel
        End Sub
    End Class
End Namespace
