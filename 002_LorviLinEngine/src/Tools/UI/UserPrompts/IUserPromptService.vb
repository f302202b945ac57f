' Contract for prompting the user. Warn takes warning parameters and returns a UserChoices answer;
' AskUserToAgreeToSave takes title, body and confirm texts and returns a Boolean.
Option Explicit On
Option Strict On
Option Infer Off

Imports LorviLin.Engine.Tools.UI.UserPrompts.Warnings
Imports LorviLin.Engine.Tools.LorviLinTheme.Windows.Message

Namespace Tools.UI.UserPrompts
Public Interface IUserPromptService

  Function Warn(userWarningParameters As IUserWarningParameters) As UserChoices

  Function AskUserToAgreeToSave(title As String, body As String, confirm As String) As Boolean

End Interface
End Namespace
