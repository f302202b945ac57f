' Backs the screen for committing pending repository changes. The constructor reads the pending
' changes for the repository path. If there are none, it shows a success message and puts the view
' into a blocking state. SaveChangesAsync moves the state to waiting, runs the save with
' CommitMessage on a background thread, and then returns the state to interactive. The State
' setter raises notifications for IsEnabled and WaitingForGitResult, so both derived flags follow
' each state change. HandleError shows the exception text under a Git error title and picks a
' blocking or non-blocking state.
Imports System.Threading.Tasks
Imports LorviLin.Common
Imports LorviLin.Common.Wpf
Imports LorviLin.Engine.IntegratorTools.Git
Imports LorviLin.Engine.IntegratorTools.Service
Imports LorviLin.Engine.Tools.UI.WPF

Namespace IntegratorTools.ViewModels
''' <summary>
''' View model associated to account save view.
''' </summary>
Public Class AccountSaveViewModel
    Inherits NotifyPropertyChangedBase

    Private Property RepositoryPath As String
    Public Property FileChanges As FileChangesViewModel
    Public Property CommitMessage As String
    Public Property MessageViewModel As New MessageAreaViewModel

    ''' <summary>
    ''' Gets the if ui is enabled.
    ''' </summary>
    ''' <value>
    ''' The is enabled.
    ''' </value>
    Public ReadOnly Property IsEnabled As Boolean
        Get
            ' A non-blocking error keeps the controls usable; every other state except CanInteract
            ' disables them.
            Return State = CustomizationUIState.CanInteract OrElse State = CustomizationUIState.NonBlockingError
        End Get
    End Property

    ReadOnly Property WaitingForGitResult As Boolean
        Get
            Return State = CustomizationUIState.WaitingForGitResult
        End Get
    End Property

    Private _state As CustomizationUIState
    Friend Property State As CustomizationUIState
        Get
            Return _state
        End Get
        Private Set(value As CustomizationUIState)
            _state = value
            NotifyPropertiesChanged("IsEnabled", "WaitingForGitResult")
        End Set
    End Property

    'The Save Account management control is displayed when he user saves new changes to the repository.
    Public Sub New(ByVal repositoryPath As String)
        Me.FileChanges = New FileChangesViewModel(GitHelper.GetPendingChanges(repositoryPath))
        Me.RepositoryPath = repositoryPath
        State = CustomizationUIState.CanInteract
        If FileChanges.Changes.Count = 0 Then
            Me.MessageViewModel.UpdateMessage($"{Language.Messages.Instance.Customization.NoChangesToSave}", MessageType.Success, Nothing)
            ' This is set after CanInteract, so an empty change set leaves the view disabled while
            ' the message still shows as a success.
            State = CustomizationUIState.BlockingError
        End If
    End Sub

    Private Sub SaveChanges()
        CustomizationService.SaveCustomization(RepositoryPath, CommitMessage)
    End Sub

    Public Sub HandleError(ByVal exception As Exception, ByVal isBlocking As Boolean)
        MessageViewModel.UpdateMessage($"{Language.Messages.Instance.Customization.GitErrorTitle}{Environment.NewLine}{exception.Message}", MessageType.Failure, Nothing)
        State = If(isBlocking, CustomizationUIState.BlockingError, CustomizationUIState.NonBlockingError)
    End Sub

    Public Async Function SaveChangesAsync() As Task
        State = CustomizationUIState.WaitingForGitResult
        NotifyPropertiesChanged("IsEnabled", "WaitingForGitResult")
        ' SaveChanges runs on a thread-pool thread; if it throws, the await rethrows here before
        ' State is reset, so State stays WaitingForGitResult.
        Await Task.Run(AddressOf SaveChanges)
        State = CustomizationUIState.CanInteract
    End Function
End Class
End Namespace
