' Contract with a single argument-free Restore method.
Option Explicit On
Option Strict On
Option Infer Off

Namespace Word.ContextualMenu.ExcelLink
Public Interface ISelection

  Sub Restore()

End Interface
End Namespace
