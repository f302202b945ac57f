' Turns a shared presentation-colors cache into one list of colors, using a selector function
' supplied by the caller. The constructor subscribes to the inner cache's Updated event. Whenever
' that cache refreshes, SetColors applies the selector and raises this object's own Updated,
' whether or not this wrapper started the refresh. UpdateAsync only forwards to the inner cache,
' and the list changes through that event.
Imports System.Drawing

Namespace PowerPoint.ConversionTools.RecoloringTool.ColorReplacementPanel.ColorPickers.CachedColors
    Public Class SpecificCachedColors
        Implements ICachedColors
        Private ReadOnly _cachedColorsPresentation As ICached(Of PowerPoint.ConversionTools.RecoloringTool.ColorReplacementPanel.ColorPickers.ColorProviders.PresentationColors)
        Private ReadOnly _getColorsFromPresentationColors As Func(Of ColorProviders.PresentationColors, List(Of Color))
        ''' <summary>
        ''' Starting with an empty list means callers get an empty list, not Nothing, before the
        ''' first refresh.
        ''' </summary>
        Private _colors As New List(Of Color)


        Public Sub New(cachedColorsPresentation As ICached(Of PowerPoint.ConversionTools.RecoloringTool.ColorReplacementPanel.ColorPickers.ColorProviders.PresentationColors), getColorsFromPresentationColors As Func(Of ColorProviders.PresentationColors, List(Of Color)))
            _cachedColorsPresentation = cachedColorsPresentation
            _getColorsFromPresentationColors = getColorsFromPresentationColors
            AddHandler _cachedColorsPresentation.Updated, AddressOf SetColors
        End Sub

        Public Event Updated() Implements ICached(Of List(Of Color)).Updated
        Public Function GetCachedData() As List(Of Color) Implements ICached(Of List(Of Color)).GetCachedData
            Return _colors
        End Function

        Private Sub SetColors()
            ' The field is given a new reference, so this code leaves unchanged any list it has
            ' already returned.
            _colors = _getColorsFromPresentationColors(_cachedColorsPresentation.GetCachedData())
            RaiseEvent Updated()
        End Sub

        ''' <summary>
        ''' If the inner fetch was already running, this returns before the new colors arrive, and
        ''' they are delivered later through Updated.
        ''' </summary>
        Public Async Function UpdateAsync() As Task Implements ICached(Of List(Of Color)).UpdateAsync
            Await _cachedColorsPresentation.UpdateAsync
        End Function
    End Class
End Namespace
