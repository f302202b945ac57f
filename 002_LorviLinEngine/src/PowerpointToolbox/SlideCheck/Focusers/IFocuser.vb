' A visual focus that can be shown and hidden again.
Namespace PowerpointToolbox.SlideCheck.Focusers
Public Interface IFocuser
    Sub Show()
    Sub Hide()
End Interface
End Namespace
