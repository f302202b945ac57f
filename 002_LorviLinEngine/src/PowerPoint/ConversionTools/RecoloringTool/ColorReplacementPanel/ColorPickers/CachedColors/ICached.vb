' Caches data of any type, refreshes it asynchronously, and exposes an Updated event.
Namespace PowerPoint.ConversionTools.RecoloringTool.ColorReplacementPanel.ColorPickers.CachedColors
    Public Interface ICached(Of T)
        Function GetCachedData() As T
        Function UpdateAsync() As Task

        Delegate Sub UpdatedEventHandler()
        Event Updated As UpdatedEventHandler
    End Interface
End Namespace
