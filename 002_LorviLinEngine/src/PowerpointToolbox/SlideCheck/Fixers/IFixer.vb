' A fix that can be applied to a warning, with a Context string and an IFocuser to show or hide
' its target.
Imports LorviLin.Engine.PowerpointToolbox.SlideCheck.Focusers

Namespace PowerpointToolbox.SlideCheck.Fixers
Public Interface IFixer
    Sub Fix()
    ReadOnly Property Context As String
    ReadOnly Property Focuser As IFocuser
End Interface

End Namespace
