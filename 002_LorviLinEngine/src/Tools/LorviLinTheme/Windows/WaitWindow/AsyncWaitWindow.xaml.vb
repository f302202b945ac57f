' Shows a modal wait window that starts an async action as soon as it loads and closes itself when
' the action ends. The Loaded handler keeps any exception in a field instead of letting it escape
' the async Sub; once the modal call returns, ShowTransitoryDialog routes that exception by the
' chosen ErrorHandling mode. The plain ShowDialog is shadowed to return Nothing without showing
' anything.
Imports System.Runtime.ExceptionServices
Imports System.Windows
Imports LorviLin.Common.Wpf
Imports LorviLin.Engine.Tools.Extensions

Namespace Tools.LorviLinTheme.Windows.WaitWindow
Partial Public Class AsyncWaitWindow

    Private ReadOnly _asyncWaitWindowAction As AsyncWaitWindowAction
    Private ReadOnly _engine As IEngine

    Private _taskException As Exception

    Public Sub New(vm As AsyncWaitWindowViewModel, asyncWaitWindowAction As AsyncWaitWindowAction, engine As IEngine)
        _asyncWaitWindowAction = asyncWaitWindowAction
        _engine = engine
        InitializeComponent()
        DataContext = vm
    End Sub

    Public Function ShowTransitoryDialog(Optional errorHandling As ErrorHandling = ErrorHandling.UseDefaultErrorWindow) As Boolean?
        ' Blocks until the Finally in the Loaded handler closes the window.
        Dim result = Me.ShowDialogWithOwner(_engine)
        If _taskException IsNot Nothing Then
            HandleException(_taskException, errorHandling)
        End If
        Return result
    End Function

    Private Sub HandleException(ex As Exception, mode As ErrorHandling)
        Select Case mode
            Case ErrorHandling.PassThrough
                ' Rethrows the original exception with its first stack trace kept.
                ExceptionDispatchInfo.Capture(ex).Throw()
            Case ErrorHandling.UseDefaultErrorWindow
                ' Every mode but PassThrough ends here, handing the engine the stored exception
                ' under a fixed label.
                _engine.HandleException(_taskException, "AsyncWaitWindow_OnLoaded", True, Nothing)
            Case Else
                _engine.HandleException(_taskException, "AsyncWaitWindow_OnLoaded", True, Nothing)
        End Select
    End Sub

    <Obsolete("Use ShowTransitoryDialog")>
    Public Overloads Function ShowDialog() As Boolean?
        Return Nothing
    End Function

    <AsyncVoidEventHandler>
    Private Async Sub AsyncWaitWindow_OnLoaded(sender As Object, e As RoutedEventArgs)
        _taskException = Nothing
        Try
            Await _asyncWaitWindowAction.InvokeAsync()
        Catch ex As Exception
            _taskException = ex
        Finally
            Close()
        End Try
    End Sub
End Class
End Namespace
