' Collects the colors of a presentation asynchronously.
Namespace PowerPoint.ConversionTools.RecoloringTool.ColorReplacementPanel.ColorPickers.ColorProviders
    Public Interface IPresentationColorsProvider
        Function GetPresentationColorsAsync() As Task(Of PresentationColors)
    End Interface
End Namespace
