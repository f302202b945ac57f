' Returns the theme colors.
Namespace PowerPoint.ConversionTools.RecoloringTool.ColorReplacementPanel.ColorPickers.ColorProviders
    Public Interface IThemeColorsProvider
        Function GetThemeColors() As IEnumerable(Of Drawing.Color)
    End Interface
End Namespace
