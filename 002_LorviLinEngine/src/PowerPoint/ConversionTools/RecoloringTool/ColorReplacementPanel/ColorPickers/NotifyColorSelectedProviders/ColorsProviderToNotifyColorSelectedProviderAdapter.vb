' Adapts a cached color list to the provider interface the picker consumes. The cache's Updated
' event is passed on as UpdatedNotifyColorSelectedAvailable. Invalidate starts an asynchronous
' cache refresh and does not wait for it, so results reach listeners only through that event.
' GetNotifyColorSelected turns the cached colors into one untitled group of color items, or into a
' placeholder when the cache is empty.
Imports System.Drawing
Imports SDrawing = System.Drawing

Imports LorviLin.Common.Extensions
Imports LorviLin.Engine.PowerPoint.ConversionTools.RecoloringTool.ColorReplacementPanel.ColorPickers.CachedColors
Imports LorviLin.Engine.PowerPoint.ConversionTools.RecoloringTool.ColorReplacementPanel.ColorPickers.NotifyColorSelecteds.ViewModels



Namespace PowerPoint.ConversionTools.RecoloringTool.ColorReplacementPanel.ColorPickers.NotifyColorSelectedProviders

  Public Class ColorsProviderToNotifyColorSelectedProviderAdapter
    Implements INotifyColorSelectedProvider

    Private ReadOnly _cachedColors As ICachedColors

    Public Sub New(cachedColors As ICachedColors)
      _cachedColors = cachedColors
      AddHandler _cachedColors.Updated, AddressOf ClrProviderToNClrProviderAdapter_Updated
    End Sub

    Private Sub ClrProviderToNClrProviderAdapter_Updated()
      RaiseEvent UpdatedNotifyColorSelectedAvailable()
    End Sub

    Public Sub Invalidate() Implements INotifyColorSelectedProvider.Invalidate
      ' The refresh is not awaited, so this returns at once. Callers must wait for
      ' UpdatedNotifyColorSelectedAvailable before reading new data.
      _cachedColors.UpdateAsync().FireAndForget()
    End Sub

    Public Function GetNotifyColorSelected() As INotifyColorSelected Implements INotifyColorSelectedProvider.GetNotifyColorSelected
      ' An empty cache gives a placeholder item rather than an empty group.
      If Not _cachedColors.GetCachedData.Any() Then Return New NoColorViewModel
      Dim colorsViewModels = _cachedColors.GetCachedData().Select(Function(color) New ColorViewModel(color))
      Return New ColorsGroupViewModel(colorsViewModels, "")
    End Function

    Public Event UpdatedNotifyColorSelectedAvailable As INotifyColorSelectedProvider.UpdatedNotifyColorSelectedAvailableEventHandler Implements INotifyColorSelectedProvider.UpdatedNotifyColorSelectedAvailable

  End Class


End Namespace
