Imports System.Windows.Controls
Imports LorviLin.Engine.Tools.LorviLinTheme.Windows

Namespace Excel.Tools

    Public Class CellReferencePrompt

        ''' <summary>
        ''' The view model supplies the CellReference, OkCommand and Strings bound in the XAML.
        ''' </summary>
        Public Sub New(viewModel As CellReferencePromptViewModel)
            InitializeComponent()
            DataContext = viewModel
        End Sub

    End Class

End Namespace
