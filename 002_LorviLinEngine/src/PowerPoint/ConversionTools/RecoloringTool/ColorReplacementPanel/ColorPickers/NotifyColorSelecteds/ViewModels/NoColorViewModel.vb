' A "no color" entry: it never raises ColorSelected, and SelectColor ignores its argument, so it
' never becomes selected.
Namespace PowerPoint.ConversionTools.RecoloringTool.ColorReplacementPanel.ColorPickers.NotifyColorSelecteds.ViewModels

    Public Class NoColorViewModel
        Implements INotifyColorSelected

#Region "Events"

        Public Event ColorSelected(selectedColor As System.Drawing.Color) Implements INotifyColorSelected.ColorSelected

#End Region

        Public Sub SelectColor(selectedColor As System.Drawing.Color) Implements INotifyColorSelected.SelectColor

        End Sub
    End Class
End Namespace
