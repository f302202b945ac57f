' Color picker view model that holds the picked color and notifies property changes.
Imports System.ComponentModel

Namespace PowerPoint.ConversionTools.RecoloringTool.ColorReplacementPanel.ColorPickers
    Public Interface IColorPickerViewModel
        Inherits INotifyPropertyChanged

        Property PickedColor As Drawing.Color
    End Interface
End Namespace
