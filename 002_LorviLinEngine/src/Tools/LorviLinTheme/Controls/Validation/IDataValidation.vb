' Contract for validating a string value: Validate takes the value, GetErrors lists the messages,
' HasErrors reports whether any exist, and ErrorsChanged announces changes.
Option Explicit On
Option Strict On
Option Infer Off

Imports System.Collections.Generic
Imports System.ComponentModel

Namespace Tools.LorviLinTheme.Controls.Validation
Public Interface IDataValidation

  ReadOnly Property HasErrors As Boolean

  Event ErrorsChanged As EventHandler(Of DataErrorsChangedEventArgs)

  Function GetErrors() As IList(Of String)

  Sub Validate(value As String)

End Interface

End Namespace
