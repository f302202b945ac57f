' Contract with one method that takes the message to show on completion.
Option Explicit On
Option Strict On
Option Infer Off

Namespace Tools.UI.WPF.Toasters
Public Interface ICompletableToaster

  Sub Complete(completedMessage As String)

End Interface
End Namespace
