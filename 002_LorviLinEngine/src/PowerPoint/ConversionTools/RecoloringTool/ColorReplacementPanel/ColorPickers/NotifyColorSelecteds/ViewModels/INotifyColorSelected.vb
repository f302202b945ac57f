' Selects a color and exposes a ColorSelected event that carries a color.
Namespace PowerPoint.ConversionTools.RecoloringTool.ColorReplacementPanel.ColorPickers.NotifyColorSelecteds.ViewModels
    Public Interface INotifyColorSelected
        Event ColorSelected(color As Drawing.Color)

        Sub SelectColor(selectedColor As Drawing.Color)
    End Interface
End Namespace
