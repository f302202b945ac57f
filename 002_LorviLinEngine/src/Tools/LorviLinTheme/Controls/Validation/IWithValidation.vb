' Exposes read-only error state: whether errors exist, the first error's text, and an event raised
' when errors change.
Option Explicit On
Option Strict On
Option Infer Off

Imports System.ComponentModel

Namespace Tools.LorviLinTheme.Controls.Validation
Public Interface IWithValidation

  ReadOnly Property HasErrors As Boolean

  ReadOnly Property FirstError As String

  Event ErrorsChanged As EventHandler(Of DataErrorsChangedEventArgs)

End Interface

End Namespace
