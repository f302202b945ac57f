' Contract for one check warning: its level, name, description, current and corrected text with
' context, and CheckResult status. It also offers Focus, Fix with an Object parameter, and a
' settable FixParameter.
Option Explicit On
Option Strict On
Option Infer Off


Namespace WordToolbox.SmartCheck.Warnings
Public Interface IWarning

  Function GetLevel() As WarningLevel

  Sub Focus()

  ReadOnly Property Name As String
  ReadOnly Property Description As String
  ReadOnly Property CurrentTextWithContext As String
  ReadOnly Property CorrectTextWithContext As String
  ReadOnly Property Status As CheckResult
  Property FixParameter As Object
  Sub Fix(fixParameters As Object)

End Interface
End Namespace
