' Produces variations of a given color.
Namespace PowerPoint.ConversionTools.RecoloringTool.ColorReplacementPanel.ColorPickers.ColorProviders
    Public Interface IColorVariator
        Function GetVariations(color As Drawing.Color) As IEnumerable(Of Drawing.Color)
    End Interface
End Namespace
