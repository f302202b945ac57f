' Keeps a snapshot of theme colors read from the provider; GetCachedData returns the latest
' snapshot, an empty list until UpdateAsync first runs, and UpdateAsync refreshes it and then
' raises Updated.
Imports System.Drawing
Imports LorviLin.Engine.PowerPoint.ConversionTools.RecoloringTool.ColorReplacementPanel.ColorPickers.ColorProviders

Namespace PowerPoint.ConversionTools.RecoloringTool.ColorReplacementPanel.ColorPickers.CachedColors
Public Class ThemeCachedColors
    Implements ICachedColors

    Private ReadOnly _themeColorsProvider As IThemeColorsProvider
    Private _colors As List(Of Color) = New List(Of Color)

    Public Sub New(themeColorsProvider As IThemeColorsProvider)
        _themeColorsProvider = themeColorsProvider
    End Sub

    Public Function GetCachedData() As List(Of Color) Implements ICached(Of List(Of Color)).GetCachedData
        Return _colors
    End Function

    Public Event Updated As ICached(Of List(Of Color)).UpdatedEventHandler Implements ICached(Of List(Of Color)).Updated

    Public Async Function UpdateAsync() As Task Implements ICached(Of List(Of Color)).UpdateAsync
        ' A new list replaces the old one, so lists handed out earlier keep the previous colors.
        _colors = _themeColorsProvider.GetThemeColors().ToList()
        RaiseEvent Updated()
        ' All work is synchronous, because awaiting an already completed task does not yield.
        Await Task.FromResult(0)
    End Function

End Class
End Namespace
