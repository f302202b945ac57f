' Declares an invoker that runs repeatable commands and can decide whether to repeat the last one.
Namespace Excel.Commands
Public Interface ILorviLinCommandInvoker
    Sub RepeatLastExecutedCommand()
    Function ShouldRepeatLastExecutedCommand() As Boolean
    Sub Invoke(command As IRepeatableLorviLinCommand)

End Interface
End Namespace
