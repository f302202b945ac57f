Imports System.Threading
Imports System.Windows.Controls
Imports LorviLin.Engine.PowerpointToolbox.SlideCheck.UI.ViewModel

Namespace PowerpointToolbox.SlideCheck.UI.View
    ''' <summary>
    ''' The slide check pane: its view model checks the active presentation and lists the warnings.
    ''' </summary>
    Partial Public Class Pane
        Inherits UserControl

        Private ReadOnly _viewModel As PaneViewModel

        Public Sub New(cancellationToken As CancellationToken)
            InitializeComponent()
            _viewModel = New PaneViewModel(cancellationToken)
            DataContext = _viewModel
        End Sub

        Public Sub CheckPresentation()
            _viewModel.CheckPresentationCommand.Execute(Nothing)
        End Sub
    End Class
End Namespace
