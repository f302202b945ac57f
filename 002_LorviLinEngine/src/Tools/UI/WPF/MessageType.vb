' Three message outcomes: success, warning or failure.
Option Explicit On
Option Strict On
Option Infer Off


Namespace Tools.UI.WPF
Public Enum MessageType
  Success
  Warning
  Failure
End Enum
End Namespace
