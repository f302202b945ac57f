' Window code-behind for choosing a customization and switching accounts for a repository. Picking
' a list entry copies its label into the search text. It then gets a client code through an
' authentication token and a service call, stores the client/account pair, and checks availability
' to set the UI state. The switch button asks the view model to switch. Only when that reports
' success does the window run the caller's callback and close.
Imports System.Windows
Imports System.Windows.Controls
Imports LorviLin.Common.Extensions
Imports LorviLin.Engine.IntegratorTools.Controller
Imports LorviLin.Engine.IntegratorTools.Service
Imports LorviLin.Engine.IntegratorTools.ViewModels

Namespace IntegratorTools.Views
Public Class CloudAccountManagementWindow

    Private ReadOnly _viewModel As CloudAccountManagementViewModel
    Private ReadOnly _onSwitchCompleted As Action

    Public Sub New(repositoryPath As String, onSwitchCompleted As Action)

        _viewModel = New CloudAccountManagementViewModel(repositoryPath)
        _onSwitchCompleted = onSwitchCompleted
        DataContext = _viewModel

        InitializeComponent()
    End Sub

    Private Sub ButtonBase_OnClick(sender As Object, e As RoutedEventArgs)

        FireSwitchAccountAndClose()

    End Sub

    Private Sub FireSwitchAccountAndClose()

        SwitchAccountAndCloseAsync().FireAndForget(Sub(ex)
                                                       _viewModel.HandleError(ex, False)
                                                   End Sub)
    End Sub

    Private Async Function SwitchAccountAndCloseAsync() As Task

        Dim accountSwitched = Await _viewModel.SwitchAccountAsync(Dispatcher)

        ' A false result leaves the window open, so the user can go on working with the view
        ' model's current state.
        If (accountSwitched) Then

            _onSwitchCompleted()

            Close()

        End If


    End Function

    Private Sub Selector_OnSelectionChanged(sender As Object, e As SelectionChangedEventArgs)

        Selector_OnSelectionChangedAsync(sender).FireAndForget(Nothing)

    End Sub

    Private Async Function Selector_OnSelectionChangedAsync(sender As Object) As Task

        Dim listBox = DirectCast(sender, ListBox)
        Dim selectedCustomization As CustomizationViewModel = listBox.SelectedValue

        ' A cleared selection arrives as Nothing, and nothing is looked up for it.
        If selectedCustomization Is Nothing Then Return

        _viewModel.SearchText = selectedCustomization.Label
        _viewModel.SelectedCustomization = selectedCustomization
        ' The search box stays disabled while the token, client-code and availability lookups
        ' below are awaited.
        _viewModel.SearchBoxEnabled = False

        Dim token = Await New AuthenticationService().GetAuthenticationTokenAsync("https://lorvilin.example/integrator-tools")

        Dim clientCode = Await AccountAndClientService.GetClientCodeAsync(token, selectedCustomization.Key.Item1)

        ' Key.Item1 feeds the client-code lookup, while Key.Item2 is carried over unchanged as the
        ' integer half of the stored pair.
        _viewModel.ClientAndAccountSelected = New ValueTuple(Of String, Integer)(clientCode, selectedCustomization.Key.Item2)

        Dim customizationAvailable = Await CloudAccountManagementController.CheckCustoAvailability(clientCode, selectedCustomization.Key.Item2)

        _viewModel.SearchBoxEnabled = True
        ' An available customization selects PerformingSwitch, and an unavailable one selects
        ' UpdateAccountAddInAvailable.
        _viewModel.CurrentUIState = If(customizationAvailable, CloudCustomizationUIState.PerformingSwitch, CloudCustomizationUIState.UpdateAccountAddInAvailable)

    End Function

End Class
End Namespace
