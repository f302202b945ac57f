' Binds the pane's XAML view to the given view model as its DataContext, rejecting Nothing before
' the component is built.
Imports System.Windows.Controls

Namespace PowerPoint.ShapeManipulation.SmartPainter

    ''' <summary>
    ''' Interaction logic for SmartPainterPane.xaml
    ''' </summary>
    Public Class SmartPainterPane
        Inherits UserControl

        Public Sub New(viewModel As SmartPainterPaneViewModel)
            If viewModel Is Nothing Then Throw New ArgumentNullException(NameOf(viewModel))

            InitializeComponent()
            DataContext = viewModel
        End Sub

    End Class

End Namespace
