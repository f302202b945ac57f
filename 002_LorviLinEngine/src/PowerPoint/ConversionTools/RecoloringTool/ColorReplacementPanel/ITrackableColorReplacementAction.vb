' Builds trackable color replacement actions from a slide, a source color and a destination color,
' with isRecoloring set to True when omitted. A trackable action adds Track to the plain
' replacement action.
Namespace PowerPoint.ConversionTools.RecoloringTool.ColorReplacementPanel
    Public Interface ITrackableColorReplacementActionFactory
        Function BuildColorReplacementAction(activePresentationSlides As Microsoft.Office.Interop.PowerPoint.Slide, sourceColor As Drawing.Color, destinationColor As Drawing.Color, Optional isRecoloring As Boolean = True) As ITrackableColorReplacementAction
    End Interface

    Public Interface ITrackableColorReplacementAction
        Inherits ColorReplacement.IColorReplacementAction

        Sub Track()
    End Interface
End Namespace
