' Turns a cache of custom colors into a picker source: every call to GetNotifyColorSelected builds
' a fresh ColorsGroupViewModel with one ColorVariationViewModel per cached color, named with the
' custom-colors message. The cache's Updated event is relayed as
' UpdatedNotifyColorSelectedAvailable so listeners know to request a new group.
Imports LorviLin.Engine.PowerPoint.ConversionTools.RecoloringTool.ColorReplacementPanel.ColorPickers.CachedColors
Imports LorviLin.Engine.PowerPoint.ConversionTools.RecoloringTool.ColorReplacementPanel.ColorPickers.NotifyColorSelecteds.ViewModels

Namespace PowerPoint.ConversionTools.RecoloringTool.ColorReplacementPanel.ColorPickers.NotifyColorSelectedProviders
    Public Class CustomColorsProviderToNotifyColorSelectedProviderAdapter
        Implements INotifyColorSelectedProvider

#Region "Properties"

        Private ReadOnly _cachedColors As ICachedColors

#End Region

#Region "Constructor"
        Public Sub New(cachedColors As ICachedColors)
            _cachedColors = cachedColors
            ' The lambda refers to this adapter, so the cache keeps it reachable as long as the
            ' handler stays attached.
            AddHandler _cachedColors.Updated, Sub() RaiseEvent UpdatedNotifyColorSelectedAvailable()
        End Sub

#End Region

#Region "Events"

        Public Event UpdatedNotifyColorSelectedAvailable() Implements INotifyColorSelectedProvider.UpdatedNotifyColorSelectedAvailable

#End Region

#Region "Methods"
        ''' <summary>
        ''' Nothing is held here, since the cache is read again on every GetNotifyColorSelected
        ''' call.
        ''' </summary>
        Public Sub Invalidate() Implements INotifyColorSelectedProvider.Invalidate
            'Nothing to invalidate
        End Sub

        Public Function GetNotifyColorSelected() As INotifyColorSelected Implements INotifyColorSelectedProvider.GetNotifyColorSelected

            Dim cachedColorsData = _cachedColors.GetCachedData()
            Dim converter As Func(Of Drawing.Color, ColorVariationViewModel) = Function(color As Drawing.Color) New ColorVariationViewModel(color)
            ' Select is lazy, but the group's constructor calls ToList, so the view models are
            ' created once there; an empty cache gives a group with no children.
            Dim colorsViewModels = cachedColorsData.Select(converter)

            Return New ColorsGroupViewModel(colorsViewModels, LorviLin.Common.Language.Messages.PowerPoint.RecoloringTool.CustomColors)
        End Function

#End Region

    End Class
End Namespace
