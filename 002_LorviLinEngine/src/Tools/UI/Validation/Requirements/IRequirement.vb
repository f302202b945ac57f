' Contract with a met-or-not check and a callback for when it fails.
Option Explicit On
Option Strict On
Option Infer Off

Namespace Tools.UI.Validation.Requirements
Public Interface IRequirement

  Function IsMet() As Boolean

  Sub FailedCallback()

End Interface
End Namespace
