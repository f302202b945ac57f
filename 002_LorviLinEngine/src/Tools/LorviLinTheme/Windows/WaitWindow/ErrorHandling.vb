' Choice between passing errors through and showing the default error window.
Option Explicit On
Option Strict On
Option Infer Off

Namespace Tools.LorviLinTheme.Windows.WaitWindow
Public Enum ErrorHandling
  PassThrough
  UseDefaultErrorWindow
End Enum
End Namespace
