' A slide-level warning that bundles several groupable warnings, such as those from font-style
' checking, into one entry and keeps them in SubWarnings.
Imports LorviLin.Engine.PowerpointToolbox.SlideCheck.Checkers.FontStyleCheck
Imports LorviLin.Engine.PowerpointToolbox.SlideCheck.Locations
Imports LorviLin.Engine.PowerpointToolbox.SlideCheck.Warnings

Namespace PowerpointToolbox.SlideCheck.Warnings.FontStyleWarnings
Friend Interface IGroupedWarning
    Inherits IWarning(Of SlideLocation)

    ReadOnly Property SubWarnings As List(Of IGroupableWarning)
End Interface
End Namespace
