' Provides the color-selection notifier, can be invalidated, and exposes an event for when an
' updated notifier is available.
Imports LorviLin.Engine.PowerPoint.ConversionTools.RecoloringTool.ColorReplacementPanel.ColorPickers.NotifyColorSelecteds.ViewModels

Namespace PowerPoint.ConversionTools.RecoloringTool.ColorReplacementPanel.ColorPickers.NotifyColorSelectedProviders
    Public Interface INotifyColorSelectedProvider
        Event UpdatedNotifyColorSelectedAvailable()

        Sub Invalidate()
        Function GetNotifyColorSelected() As INotifyColorSelected
    End Interface
End Namespace
