' Adapts cached theme colors to the picker's provider interface and shows each theme color
' together with its variations. As in the plain color adapter, the cache's Updated event is
' relayed as UpdatedNotifyColorSelectedAvailable, and Invalidate starts an unawaited cache
' refresh. GetNotifyColorSelected builds one group per theme color: the base color is its distinct
' child, and the variator's output forms the remaining children. All groups sit inside a single
' group titled with the localized theme-colors message. An empty cache gives that outer group with
' no children, not a placeholder.
Imports System.Drawing
Imports System.Linq
Imports SDrawing = System.Drawing
Imports LorviLin.Common.Extensions
Imports LorviLin.Engine.PowerPoint.ConversionTools.RecoloringTool.ColorReplacementPanel.ColorPickers.CachedColors
Imports LorviLin.Engine.PowerPoint.ConversionTools.RecoloringTool.ColorReplacementPanel.ColorPickers.ColorProviders
Imports LorviLin.Engine.PowerPoint.ConversionTools.RecoloringTool.ColorReplacementPanel.ColorPickers.NotifyColorSelecteds.ViewModels
Imports LorviLin.Common.Language

Namespace PowerPoint.ConversionTools.RecoloringTool.ColorReplacementPanel.ColorPickers.NotifyColorSelectedProviders

  Public Class ThemeColorsProviderToNotifyColorSelectedProviderAdapter
    Implements INotifyColorSelectedProvider

    Private ReadOnly _themeCachedColors As ICachedColors
    Private ReadOnly _colorVariator As IColorVariator

    Public Sub New(themeCachedColors As ICachedColors, colorVariator As IColorVariator)
      _themeCachedColors = themeCachedColors
      _colorVariator = colorVariator
      AddHandler _themeCachedColors.Updated, AddressOf UpdatedNotifyColorSelectedProvider
    End Sub

    Public Event UpdatedNotifyColorSelectedAvailable As INotifyColorSelectedProvider.UpdatedNotifyColorSelectedAvailableEventHandler Implements INotifyColorSelectedProvider.UpdatedNotifyColorSelectedAvailable

    Public Sub Invalidate() Implements INotifyColorSelectedProvider.Invalidate
      ' Returns before the reload finishes; new theme colors appear only after the relayed event
      ' fires.
      _themeCachedColors.UpdateAsync().FireAndForget()
    End Sub

    Public Function GetNotifyColorSelected() As INotifyColorSelected Implements INotifyColorSelectedProvider.GetNotifyColorSelected
      ' With three theme colors and four variations each, this gives three groups, each holding
      ' one base color and four variation items. The outer Select is lazy, while ToList
      ' materializes each color's variations when that group is created.
      Dim themeColorsChildrenViewModels = _themeCachedColors.GetCachedData() _
        .Select(Function(themeColor) New ColorsGroupWithDistinctChildViewmodel(
                  New ColorViewModel(themeColor),
                  BuildColorVariationViewModels(themeColor).ToList()))
      Return New ColorsGroupViewModel(themeColorsChildrenViewModels, Messages.PowerPoint.RecoloringTool.ThemeColors)
    End Function

    Private Function BuildColorVariationViewModels(themeColor As SDrawing.Color) As IEnumerable(Of INotifyColorSelected)
      ' The variator alone decides how many variations each color gets and in what order.
      Dim colorVariations = _colorVariator.GetVariations(themeColor)
      Return colorVariations.Select(Function(color) New ColorVariationViewModel(color))
    End Function

    Private Sub UpdatedNotifyColorSelectedProvider()
      RaiseEvent UpdatedNotifyColorSelectedAvailable()
    End Sub

  End Class

End Namespace
