' Wraps delegates as WPF ICommand objects. ActionCommand(Of T) casts the command parameter to T
' and runs the action. A thrown exception is either reported through
' Engine.Instance.HandleException or logged and rethrown, depending on the flag given at
' construction. The non-generic ActionCommand fixes T to Object, and EngineActionCommand builds on
' it so each execution is logged and run through Engine.Instance.InvokeWithEngine with a
' checklist, optionally with alerts turned off in the host. CanExecuteChanged is tied to
' CommandManager.RequerySuggested, so WPF re-queries CanExecute on its own schedule.
Imports System.Windows.Input
Imports LorviLin.Common.Logging

Namespace Tools.LorviLinTheme.Commands
Public Class ActionCommand
    Inherits ActionCommand(Of Object)

    Public Sub New(action As Action(Of Object), handleExceptions As Boolean, Optional featureName As String = "ActionCommand")
        MyBase.New(action, Nothing, handleExceptions, featureName)
    End Sub

    Public Sub New(action As Action(Of Object), canExecute As Predicate(Of Object), handleExceptions As Boolean, Optional featureName As String = "ActionCommand")
        MyBase.New(action, canExecute, handleExceptions, featureName)
    End Sub
End Class
Public Class ActionCommand(Of T)
    Implements ICommand

    ReadOnly _action As Action(Of T)
    Private ReadOnly _handleExceptions As Boolean
    ReadOnly _featureName As String

    Public Sub New(action As Action(Of T), handleExceptions As Boolean, Optional featureName As String = "ActionCommand")
        Me.New(action, Nothing, handleExceptions, featureName)
    End Sub

    ''' <summary>
    ''' Protected, so from outside the predicate can be supplied only through the non-generic
    ''' ActionCommand. featureName is the label passed to HandleException when the action fails.
    ''' </summary>
    Protected Sub New(action As Action(Of T), canExecute As Predicate(Of T), handleExceptions As Boolean, Optional featureName As String = "ActionCommand")
        _action = action
        _canExecute = canExecute
        _handleExceptions = handleExceptions
        _featureName = featureName

    End Sub

    Public Overridable Sub Execute(parameter As Object) Implements ICommand.Execute
        Try
            ' A null action makes Execute a no-op. If the parameter cannot convert to T, CType
            ' throws, and that exception goes through the same Catch as one thrown by the action.
            _action?.Invoke(CType(parameter, T))
        Catch e As Exception
            ' With handling on, the exception is reported and swallowed, so the caller sees a
            ' normal return.
            If _handleExceptions Then
                Engine.Instance.HandleException(e, _featureName, True, Nothing)
            Else
                'this case is reserved for asynchronous delegates
                'see UpsertGlossaryEntryCommand
                Log.Warning("error in ActionCommand", e)
                Throw
            End If
        End Try
    End Sub

    ReadOnly _canExecute As Predicate(Of T)
    ''' <summary>
    ''' With no predicate the command is always enabled; otherwise the parameter is cast to T just
    ''' as in Execute.
    ''' </summary>
    Public Function CanExecute(parameter As Object) As Boolean Implements ICommand.CanExecute
        Return If(_canExecute Is Nothing, True, _canExecute(CType(parameter, T)))
    End Function

    ''' <summary>
    ''' Handlers are not stored here but attached to CommandManager.RequerySuggested, so they fire
    ''' whenever WPF suggests re-evaluating commands.
    ''' </summary>
    Public Custom Event CanExecuteChanged As EventHandler Implements ICommand.CanExecuteChanged
        AddHandler(value As EventHandler)
            AddHandler CommandManager.RequerySuggested, value
        End AddHandler
        RemoveHandler(value As EventHandler)
            RemoveHandler CommandManager.RequerySuggested, value
        End RemoveHandler
        RaiseEvent(sender As Object, e As EventArgs)
            CanExecute(sender)
        End RaiseEvent
    End Event
End Class


Friend Class EngineActionCommand
    Inherits ActionCommand

    Private ReadOnly _actionName As String
    Private ReadOnly _checklist As IEngineCheckList
    Private ReadOnly _actionCommandName As String

    Public Sub New(action As Action(Of Object), actionName As String, checklist As IEngineCheckList, Optional disableExcelAlerts As Boolean = False)
        ' handleExceptions is False, so exceptions from the action leave MyBase.Execute and reach
        ' InvokeWithEngine.
        MyBase.New(GetModifiedAction(action, disableExcelAlerts), False, "ActionCommand")
        Me._actionName = actionName
        Me._checklist = checklist
        Me._actionCommandName = "EngineActionCommand"
    End Sub

    Public Overrides Sub Execute(parameters As Object)
        LogCallToAction()

        ' Base execution is wrapped in a lambda so the engine wrapper decides when the action
        ' runs. The description reads, for example, "EngineActionCommand Save" when actionName is
        ' "Save".
        Dim executeAction = Sub() MyBase.Execute(parameters)
        Dim description = String.Format("{0} {1}", _actionCommandName, _actionName)
        Engine.Instance.InvokeWithEngine(executeAction, _checklist, Nothing, description, Nothing)
    End Sub

    Private Sub LogCallToAction()
        Log.Info($"{_actionCommandName}: calling {_actionName}")
    End Sub

    Private Shared Function GetModifiedAction(action As Action(Of Object), disableExcelAlerts As Boolean) As Action(Of Object)
        ' Wrapping happens only when requested and Engine.IsExcel is true; otherwise the action is
        ' returned unchanged.
        If Not disableExcelAlerts OrElse Not Engine.IsExcel Then Return action
        Return Sub(param)
                   Dim app = Engine.Excel.Application
                   ' The previous DisplayAlerts value is captured and restored in Finally, so the
                   ' application's setting comes back even when the action throws.
                   Dim displayAlerts = app.DisplayAlerts
                   app.DisplayAlerts = False
                   Try
                       action(param)
                   Finally
                       app.DisplayAlerts = displayAlerts
                   End Try
               End Sub
    End Function
End Class
End Namespace
