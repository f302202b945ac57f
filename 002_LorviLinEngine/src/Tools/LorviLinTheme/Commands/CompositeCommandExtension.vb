' Extension that combines two commands into one CompositeCommand, passing them in the order given,
' as in first.FollowedBy(second).
Imports System.Windows.Input
Imports LorviLin.Engine.Tools.LorviLinTheme.Commands

Namespace Tools.LorviLinTheme.Commands
Public Module CompositeCommandExtension
  <System.Runtime.CompilerServices.Extension()>
  Public Function FollowedBy(ByVal command1 As ICommand, ByVal command2 As ICommand) As ICommand
    Return New CompositeCommand(command1, command2)
  End Function
End Module
End Namespace
