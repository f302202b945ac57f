Option Explicit On
Option Strict On
Option Infer Off


Namespace WordToolbox.SmartCheck.Warnings
Public Interface IWarning

  Function GetLevel() As WarningLevel

  ''' <summary>
  ''' Moves the user to the spot the warning refers to.
  ''' </summary>
  Sub Focus()

End Interface
End Namespace
