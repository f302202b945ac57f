' Kinds of neighbouring character, numbered from 1, so zero matches no member.
Option Explicit On
Option Strict On
Option Infer Off

Namespace WordToolbox.SmartCheck
Public Enum PossibleSurroundingCharacter
  NotASpace = 1
  StandardSpace = 2
  NonBreakingSpace = 3
End Enum
End Namespace
