' Wraps an async library action as a UI command that only administrators can run. Execute starts
' the action without waiting for it. The action first checks admin permission through a
' Ninject-resolved service, then runs through the engine with the checklist and action name. In
' Excel, options can turn alerts off while it runs.
Imports System.Threading
Imports System.Windows.Input
Imports Ninject
Imports LorviLin.Common.Extensions
Imports LorviLin.Engine.Tools

Namespace LibraryV2.UI.ActionCommands
Friend Class AdminCommand
    Implements ICommand

    Private ReadOnly _asyncFunction As Func(Of Task)
    Private ReadOnly _actionName As String
    Private ReadOnly _userIsAdmin As Boolean
    Private ReadOnly _checklist As IEngineCheckList
    Private ReadOnly _options As LibraryActionOptions

    Public Event CanExecuteChanged As EventHandler Implements ICommand.CanExecuteChanged

    Public Sub New(asyncFunction As Func(Of Task), actionName As String, userIsAdmin As Boolean, checklist As IEngineCheckList, Optional options As LibraryActionOptions = Nothing)
        _asyncFunction = asyncFunction
        _actionName = actionName
        _userIsAdmin = userIsAdmin
        _checklist = checklist
        _options = options
    End Sub

    Public Function CanExecute(parameter As Object) As Boolean Implements ICommand.CanExecute
        ' Depends only on the flag passed to the constructor; CanExecuteChanged is never raised
        ' here.
        Return _userIsAdmin
    End Function

    Public Sub Execute(parameter As Object) Implements ICommand.Execute
        ' The task is not awaited, so Execute returns while the action may still be running.
        TaskExtensions2.FireAndForget(ExecuteAsync(), Nothing)
    End Sub

    Private Async Function ExecuteAsync() As Task
        ' Checks permission again at run time; a refusal returns before any engine call.
        If Not NinjectHelpers.NinjectKernel.Get(Of IAdminActionPermission)().CheckAdministrationPossibleOrWarn() Then Return

        If MustDisableAlerts() Then
            Await DisableAlertsAndRunWithEngine()
        Else
            Await RunWithEngineAsync()
        End If
    End Function

    Private Function MustDisableAlerts() As Boolean
        ' True only when options exist, ask for alerts off, and the host is Excel; with no
        ' options, alerts are left alone.
        Return _options IsNot Nothing AndAlso Not _options.DisplayAlerts AndAlso Engine.IsExcel
    End Function

    Private Async Function DisableAlertsAndRunWithEngine() As Task
        Dim excelApplication = Engine.Excel.Application
        ' The saved setting is restored in Finally, even if the action throws.
        Dim previousDisplayAlerts = excelApplication.DisplayAlerts
        excelApplication.DisplayAlerts = _options.DisplayAlerts

        Try
            Await RunWithEngineAsync()
        Finally
            excelApplication.DisplayAlerts = previousDisplayAlerts
        End Try
    End Function

    Private Async Function RunWithEngineAsync() As Task
        Await Engine.Instance.InvokeSynchronousPartWithEngine(_asyncFunction, _checklist, CancellationToken.None, _actionName)
    End Function
End Class
End Namespace
