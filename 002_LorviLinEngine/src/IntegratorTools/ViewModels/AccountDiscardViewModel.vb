' Loads a repository's pending git changes and lets the user discard them after a confirmation
' prompt, tracking a UI state that decides whether controls are enabled or a wait indicator shows.
' The constructor reads the changes, and when there are none it shows a message and blocks the
' view. DiscardChangesAsync switches to the waiting state and runs the prompt and discard on a
' background task. It then returns to CanInteract. HandleError shows a git error and sets either a
' blocking or a non-blocking state.
Imports System.ComponentModel
Imports LorviLin.Common
Imports LorviLin.Common.Language
Imports LorviLin.Common.RepositoryManagement
Imports LorviLin.Common.Wpf
Imports LorviLin.Engine.IntegratorTools.Git
Imports LorviLin.Engine.Tools.UI.WPF

Namespace IntegratorTools.ViewModels
    Public Class AccountDiscardViewModel
        Inherits NotifyPropertyChangedBase

        Private Property RepositoryPath As String
        Public Property FileChanges As FileChangesViewModel
        Public Property MessageViewModel As New MessageAreaViewModel
        Public ReadOnly Property IsEnabled As Boolean
            Get
                Return State = CustomizationUIState.CanInteract OrElse State = CustomizationUIState.NonBlockingError
            End Get
        End Property

        Public ReadOnly Property WaitingForGitResult As Boolean
            Get
                Return State = CustomizationUIState.WaitingForGitResult
            End Get
        End Property

        'this has to stay internal, otherwise WPF receives empty
        Private _state As CustomizationUIState
        Friend Property State As CustomizationUIState
            Get
                Return _state
            End Get
            Private Set(value As CustomizationUIState)
                _state = value
                ' IsEnabled and WaitingForGitResult are computed from State on read, so each state
                ' change must raise their notifications for bindings to refresh.
                NotifyPropertiesChanged("IsEnabled", "WaitingForGitResult")
            End Set
        End Property

        Public Sub New(repositoryPath As String)
            FileChanges = New FileChangesViewModel(GitHelper.GetPendingChanges(repositoryPath))
            Me.RepositoryPath = repositoryPath
            ' CanInteract is the default and is replaced just below when there is nothing to
            ' discard.
            State = CustomizationUIState.CanInteract
            If FileChanges.Changes.Count = 0 Then
                MessageViewModel.UpdateMessage($"{Messages.Instance.Customization.NoChangesToDiscard}", MessageType.Success, Nothing)
                ' BlockingError makes IsEnabled false, so a view with no changes cannot start a
                ' discard.
                State = CustomizationUIState.BlockingError
            End If
        End Sub

        Private Sub DiscardChanges()
            Dim confirmDiscardMessage = Messages.Instance.Customization.ConfirmDiscardChanges
            Dim confirmDiscardResult = UserDialog.ShowMsgBox(confirmDiscardMessage, MsgBoxStyle.YesNo Or MsgBoxStyle.Exclamation Or MsgBoxStyle.MsgBoxSetForeground, Messages.Instance.Common.TitleWarning)
            ' Only a Yes answer calls Discard; any other answer returns with the changes
            ' untouched.
            If confirmDiscardResult = MsgBoxResult.Yes Then
                GitHelper.Discard(RepositoryPath)
            End If

        End Sub

        Public Sub HandleError(exception As Exception, isBlocking As Boolean)
            MessageViewModel.UpdateMessage($"{Messages.Instance.Customization.GitErrorTitle}{Environment.NewLine}{exception.Message}", MessageType.Failure, Nothing)
            ' NonBlockingError keeps IsEnabled true, so the user can retry; BlockingError disables
            ' the view.
            State = If(isBlocking, CustomizationUIState.BlockingError, CustomizationUIState.NonBlockingError)
        End Sub

        Public Async Function DiscardChangesAsync() As Task
            State = CustomizationUIState.WaitingForGitResult
            NotifyPropertiesChanged("IsEnabled", "WaitingForGitResult")
            ' If DiscardChanges throws, the exception reaches the caller and the reset to
            ' CanInteract below is not reached.
            Await Task.Run(AddressOf DiscardChanges)
            State = CustomizationUIState.CanInteract
        End Function

    End Class
End Namespace
