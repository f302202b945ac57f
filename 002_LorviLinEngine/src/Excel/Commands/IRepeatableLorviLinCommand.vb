' Extends the command with a getter for the command to run when repeating.
Namespace Excel.Commands
Public Interface IRepeatableLorviLinCommand
    Inherits ILorviLinCommand

    Function GetCommandToRepeat() As IRepeatableLorviLinCommand

End Interface
End Namespace
