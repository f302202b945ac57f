' Window code-behind that builds its own view model from a repository path, runs the model's
' discard when the button is clicked, and closes afterward. Closing is blocked while the model
' waits for a Git result.
Imports System.ComponentModel
Imports System.Windows
Imports LorviLin.Common.Extensions
Imports LorviLin.Engine.IntegratorTools.ViewModels


Namespace IntegratorTools.Views
Public Class AccountDiscardWindow

    Private ReadOnly _viewModel As AccountDiscardViewModel

    Public Sub New(repositoryPath As String)

        _viewModel = New AccountDiscardViewModel(repositoryPath)
        DataContext = _viewModel

        InitializeComponent()

    End Sub

    Private Sub DiscardButton_OnClick(sender As Object, e As RoutedEventArgs)

        DiscardChangesAndCloseAsync _
            .FireAndForget(Sub(ex) _viewModel.HandleError(ex, False))

    End Sub

    Private Sub AccountDiscardWindow_OnClosing(sender As Object, e As CancelEventArgs)
        e.Cancel = _viewModel.State = CustomizationUIState.WaitingForGitResult
    End Sub

    Private Async Function DiscardChangesAndCloseAsync() As Task

        Await _viewModel.DiscardChangesAsync

        ' This runs only if the discard finished without throwing. Otherwise the exception goes to
        ' HandleError and the window stays open.
        Close()

    End Function
End Class
End Namespace
