' A ColorViewModel subtype that only gives single color variations their own type.
Namespace PowerPoint.ConversionTools.RecoloringTool.ColorReplacementPanel.ColorPickers.NotifyColorSelecteds.ViewModels

    Public Class ColorVariationViewModel
        Inherits ColorViewModel

        Public Sub New(color As Drawing.Color)
            MyBase.New(color)
        End Sub
    End Class
End Namespace
