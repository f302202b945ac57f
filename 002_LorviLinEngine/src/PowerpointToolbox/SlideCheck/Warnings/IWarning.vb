Imports LorviLin.Engine.PowerpointToolbox.SlideCheck.Fixers
Imports LorviLin.Engine.PowerpointToolbox.SlideCheck.Focusers
Imports LorviLin.Engine.PowerpointToolbox.SlideCheck.Locations

Namespace PowerpointToolbox.SlideCheck.Warnings

    ''' <summary>
    ''' What a checker finds at one location: what kind of fault it is, the text around it, how to
    ''' show it and the fixers that mend it. Covariant, so a warning on a text location is also a
    ''' warning on a location.
    ''' </summary>
    Public Interface IWarning(Of Out T As ILocation)
        ReadOnly Property Location As T
        ReadOnly Property Type As String
        ReadOnly Property Description As String
        ReadOnly Property Context As String
        ReadOnly Property ExtendedContext As String
        ReadOnly Property Fixers As List(Of IFixer)
        ReadOnly Property Focuser As IFocuser
    End Interface

End Namespace
