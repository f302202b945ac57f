Imports System.Windows.Controls
Namespace PowerPoint.AzureOpenAI.UI
Public Class AiPane
    Inherits UserControl
    ''' <summary>
    ''' Initializes a new instance of the <see cref="AiPane"/> class that hosts the prompt template.
    ''' </summary>
    Public Sub New(viewModel As AiPaneViewModel)
        InitializeComponent()

        ' The pane's XAML bindings resolve against this view model.
        DataContext = viewModel
    End Sub
End Class
End Namespace
