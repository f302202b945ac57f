' Window code-behind that builds its view model from a repository path, runs the model's save on
' click and then closes. Closing is refused while the model is waiting for a Git result.
Imports System.ComponentModel
Imports System.Windows
Imports LorviLin.Common.Extensions
Imports LorviLin.Engine.IntegratorTools.ViewModels

Namespace IntegratorTools.Views
Public Class AccountSaveWindow

    Private ReadOnly _viewModel As AccountSaveViewModel

    Public Sub New(repositoryPath As String)

        _viewModel = New AccountSaveViewModel(repositoryPath)
        ' This is set before InitializeComponent so the XAML bindings resolve against this view
        ' model as soon as they load.
        DataContext = _viewModel

        InitializeComponent()
    End Sub

    Private Sub SaveButton_OnClick(sender As Object, e As RoutedEventArgs)

        SaveChangesAndCloseAsync.FireAndForget(Sub(ex) _viewModel.HandleError(ex, False))

    End Sub

    Private Sub AccountSaveWindow_OnClosing(sender As Object, e As CancelEventArgs)
        e.Cancel = _viewModel.State = CustomizationUIState.WaitingForGitResult
    End Sub

    Private Async Function SaveChangesAndCloseAsync() As Task

        Await _viewModel.SaveChangesAsync

        Close()

    End Function
End Class
End Namespace
