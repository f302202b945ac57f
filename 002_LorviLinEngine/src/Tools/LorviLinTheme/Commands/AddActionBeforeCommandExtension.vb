' Extension that wraps a command so that a given action runs before each execution, as in
' command.PrecededBy(action).
Imports System.Windows.Input
Imports LorviLin.Engine.Tools.LorviLinTheme.Commands

Namespace Tools.LorviLinTheme.Commands
Public Module AddActionBeforeCommandExtension
  <System.Runtime.CompilerServices.Extension()>
  Public Function PrecededBy(ByVal command As ICommand, ByVal action As Action) As ICommand
    Return New WithActionBeforeExecuteCommand(command, action)
  End Function
End Module
End Namespace
