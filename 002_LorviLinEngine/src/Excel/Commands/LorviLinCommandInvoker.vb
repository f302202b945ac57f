Namespace Excel.Commands
''' <summary>
''' Runs the formatting commands: each command's checks first (with their message to the user
''' when they fail), then the command; the last command run is kept for the repeat key.
''' </summary>
Public Class LorviLinCommandInvoker
    Implements ILorviLinCommandInvoker

    Private ReadOnly _application As Microsoft.Office.Interop.Excel.Application
    Private _lastExecutedCommand As IRepeatableLorviLinCommand

    Public Sub New(application As Microsoft.Office.Interop.Excel.Application)
        _application = application
    End Sub

    Public Sub Invoke(command As IRepeatableLorviLinCommand) Implements ILorviLinCommandInvoker.Invoke
        Dim checkResults = ExcelEngineCheckList.PerformChecksShowingRelatedErrorMessage(_application, command.Checks)
        If Not checkResults.CheckResult Then Return
        command.Execute(_application, checkResults)
        _lastExecutedCommand = command
    End Sub

    Public Function ShouldRepeatLastExecutedCommand() As Boolean Implements ILorviLinCommandInvoker.ShouldRepeatLastExecutedCommand
        Return _lastExecutedCommand IsNot Nothing
    End Function

    ''' <summary>
    ''' Runs what the last command gives to repeat (a cycling command gives the step it applied),
    ''' which then becomes the last command.
    ''' </summary>
    Public Sub RepeatLastExecutedCommand() Implements ILorviLinCommandInvoker.RepeatLastExecutedCommand
        Dim commandToRepeat = _lastExecutedCommand?.GetCommandToRepeat()
        If commandToRepeat Is Nothing Then Return
        Invoke(commandToRepeat)
    End Sub

End Class
End Namespace
