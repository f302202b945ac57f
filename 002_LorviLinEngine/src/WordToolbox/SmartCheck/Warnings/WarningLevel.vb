' Severity levels numbered 1 to 3, so zero matches no member.
Option Explicit On
Option Strict On
Option Infer Off


Namespace WordToolbox.SmartCheck.Warnings
Public Enum WarningLevel
  Info = 1
  Warning = 2
  Critical = 3
End Enum
End Namespace
