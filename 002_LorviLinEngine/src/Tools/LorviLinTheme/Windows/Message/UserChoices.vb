' Answer values returned by IUserPromptService.Warn: confirmation, alternative or cancellation.
Option Explicit On
Option Strict On
Option Infer Off

Namespace Tools.LorviLinTheme.Windows.Message
Public Enum UserChoices
  Confirmation
  Alternative
  Cancellation
End Enum
End Namespace
