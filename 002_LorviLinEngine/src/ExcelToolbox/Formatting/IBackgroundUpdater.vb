' Declares cycling through interior background colors from a list, and removing the background.
Imports System.Collections.Generic

Namespace ExcelToolbox.Formatting
Interface IBackgroundUpdater

    Sub ApplyNextCycleBackgroundColor(interiorColorFormats As List(Of RngInterior))
    Sub RemoveBackground()

End Interface
End Namespace
