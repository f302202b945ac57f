' Texts a warning prompt needs, a title, a body and three button labels, plus whether the cancel
' button is the default one.
Option Explicit On
Option Strict On
Option Infer Off

Namespace Tools.UI.UserPrompts.Warnings
Public Interface IUserWarningParameters

  ReadOnly Property Title As String

  ReadOnly Property Text As String

  ReadOnly Property ConfirmButtonText As String

  ReadOnly Property CancelButtonText As String

  ReadOnly Property AlternativeButtonText As String

  ReadOnly Property IsCancelDefaultButton As Boolean

End Interface
End Namespace
