' Contract returning the error messages that a set of rules produces for one string.
Option Explicit On
Option Strict On
Option Infer Off

Imports System.Collections.Generic

Namespace Tools.UI.Validation
Public Interface ITextValidationRuleSet

  Function GetErrors(value As String) As IList(Of String)

End Interface
End Namespace
