' Responds to an invalid COM object error and is told whether the user clicked a single fix rather
' than a batch.
Namespace PowerpointToolbox.SlideCheck.UI.ViewModel
Public Interface IInvalidComObjectHandler
    Sub HandleInvalidComObjectException(userClickedOnSingleFix As Boolean)
End Interface
End Namespace
