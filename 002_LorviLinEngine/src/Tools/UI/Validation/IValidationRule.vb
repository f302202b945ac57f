' Contract that checks one string and returns a WPF ValidationResult.
Option Explicit On
Option Strict On
Option Infer Off

Imports System.Windows.Controls

Namespace Tools.UI.Validation
Public Interface IValidationRule

  Function Validate(text As String) As ValidationResult

End Interface
End Namespace
