' Contract with one argument-free event, ClipboardChanged.
Option Explicit On
Option Strict On
Option Infer Off

Namespace Tools.WindowsAPI.ClipboardAPI
Public Interface INotifyClipboardChanged

  Event ClipboardChanged()

End Interface
End Namespace
