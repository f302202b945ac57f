' Code-behind for the add-tag dialog; it builds the view and binds it to the view model it is
' given.
Imports LorviLin.Engine.Tools.LorviLinTheme.Windows
Imports LorviLin.Engine.PowerPoint.Integrator.ShowTags.ViewModels

Namespace PowerPoint.Integrator.ShowTags.Views

    Public Class AddTagWindow
        Inherits WpfWindow

        Public Property Key As String

        Public Sub New(viewModel As AddTagViewModel)
            InitializeComponent()
            DataContext = viewModel
        End Sub
    End Class

End Namespace
