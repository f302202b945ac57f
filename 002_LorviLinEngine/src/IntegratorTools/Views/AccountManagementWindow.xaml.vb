' Code-behind for a window where the user picks a customization and a source branch, then switches
' the account through GitAccountManagementViewModel. Both buttons run the switch in the background
' and route errors to the view model's HandleError. On a successful switch, the caller's callback
' runs before the window closes. Closing is refused while a git operation is in progress. The list
' handlers copy the chosen item's text into the matching search box and record the selection.
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports LorviLin.Common.Extensions
Imports LorviLin.Engine.IntegratorTools.ViewModels

Namespace IntegratorTools.Views
Public Class AccountManagementWindow

    Private ReadOnly _viewModel As GitAccountManagementViewModel
    Private ReadOnly _onSwitchCompleted As Action
    Public Sub New(repositoryPath As String, onSwitchCompleted As Action)
        _viewModel = New GitAccountManagementViewModel(repositoryPath)
        _onSwitchCompleted = onSwitchCompleted
        ' DataContext is assigned before InitializeComponent so XAML bindings resolve against the
        ' view model as the markup loads.
        Me.DataContext = _viewModel
        InitializeComponent()
    End Sub

    Private Sub ButtonBase_OnClick(sender As Object, e As RoutedEventArgs)
        FireSwitchAccountAndClose(False)
    End Sub

    Private Sub ButtonBlank_OnClick(sender As Object, e As RoutedEventArgs)
        FireSwitchAccountAndClose(True)
    End Sub

    Private Sub FireSwitchAccountAndClose(isBlank As Boolean)
        ' The task is not awaited here; any exception from the switch goes to HandleError instead
        ' of the click handler.
        TaskExtensions2.FireAndForget(SwitchAccountAndCloseAsync(isBlank), Sub(ex) _viewModel.HandleError(ex, False))
    End Sub

    Private Sub AccountManagementWindow_OnClosing(sender As Object, e As CancelEventArgs)
        ' Cancelling the close while waiting for git keeps the window alive until the pending
        ' switch finishes.
        e.Cancel = _viewModel.CurrentUIState = CustomizationUIState.WaitingForGitResult
    End Sub

    Private Sub Selector_OnSelectionChanged(sender As Object, e As SelectionChangedEventArgs)
        Dim senderListBox = CType(sender, ListBox)
        Dim customization = CType(senderListBox.SelectedValue, CustomizationViewModel)
        If customization IsNot Nothing Then
            _viewModel.SearchText = customization.Label
            _viewModel.SelectedCustomization = customization
        End If
    End Sub

    Private Sub BranchSelector_OnSelectionChanged(sender As Object, e As SelectionChangedEventArgs)
        Dim senderListBox = CType(sender, ListBox)
        Dim branch = CType(senderListBox.SelectedValue, BranchViewModel)
        If branch IsNot Nothing Then
            _viewModel.SearchConfigBranchText = branch.DisplayName
            _viewModel.SelectedSourceBranch = branch
        End If
    End Sub

    Private Async Function SwitchAccountAndCloseAsync(isBlank As Boolean) As Task
        Dim result = Await _viewModel.SwitchAccountAsync(isBlank)
        ' A false result leaves the window open and skips the callback, so the user can retry.
        If result Then
            _onSwitchCompleted.Invoke()
            Close()
        End If
    End Function
End Class
End Namespace
