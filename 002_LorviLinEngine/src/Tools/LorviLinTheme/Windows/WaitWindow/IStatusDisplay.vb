' Contract for a status display with settable title and details, plus OfferAlternateAction, whose
' last optional flag defaults to True.
Option Explicit On
Option Strict On
Option Infer Off

Namespace Tools.LorviLinTheme.Windows.WaitWindow
Public Interface IStatusDisplay
  Property Title As String
  Property Details As String
  Sub OfferAlternateAction(callbackOnSkip As Action, buttonText As String, message As String, Optional resetWhenTitleChanges As Boolean = True)
End Interface
End Namespace
