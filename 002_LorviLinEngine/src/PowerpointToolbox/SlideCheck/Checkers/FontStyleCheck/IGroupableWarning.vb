Imports LorviLin.Engine.PowerpointToolbox.SlideCheck.Locations
Imports LorviLin.Engine.PowerpointToolbox.SlideCheck.Warnings

Namespace PowerpointToolbox.SlideCheck.Checkers.FontStyleCheck

    ''' <summary>
    ''' A text warning that the font style check merges with others of the same NameForGrouping
    ''' into one GroupedWarning per slide.
    ''' </summary>
    Public Interface IGroupableWarning
        Inherits IWarning(Of ITextLocation)

        ReadOnly Property NameForGrouping As String
    End Interface

End Namespace
