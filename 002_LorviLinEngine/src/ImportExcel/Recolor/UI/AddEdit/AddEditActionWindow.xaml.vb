Imports System.Windows
Imports LorviLin.Engine.ImportExcel.Recolor.UI.AddEdit.ViewModels

Namespace ImportExcel.Recolor.UI.AddEdit
    ''' <summary>
    ''' Adds or edits a recolor rule of the export settings. Closed with OK, UserChoice holds the
    ''' rule as set.
    ''' </summary>
    Partial Public Class AddEditActionWindow
        Inherits Window

        Private ReadOnly _viewModel As AddEditActionViewModel

        Public Sub New()
            Me.New(Nothing)
        End Sub

        Public Sub New(action As RecolorAction?)
            InitializeComponent()
            _viewModel = New AddEditActionViewModel(action)
            DataContext = _viewModel
        End Sub

        Public ReadOnly Property UserChoice As RecolorAction
            Get
                Return _viewModel.Choice
            End Get
        End Property

        Private Sub OkButton_Click(sender As Object, e As RoutedEventArgs)
            DialogResult = True
        End Sub
    End Class
End Namespace
