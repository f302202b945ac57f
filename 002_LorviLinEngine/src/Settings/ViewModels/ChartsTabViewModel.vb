' Exposes three chart options from an IEffectiveSettings instance as bindable Boolean properties
' for the Charts settings tab. The properties read and write the settings object directly rather
' than keeping copies. Two of them invert the stored consolidate flags so the tab can speak in
' terms of stacking. The constructor also builds a TeamSettingsCheckboxViewModel over the same
' three settings and hands it Reload, which makes all three properties raise change notifications
' so bindings re-read them.
Imports System.Diagnostics.CodeAnalysis
Imports System.Reflection
Imports LorviLin.Common
Imports LorviLin.Common.Extensions
Imports LorviLin.Common.Wpf
Imports LorviLin.Engine.Config.AccountSettings
Imports LorviLin.Engine.Config.AccountSettings.EffectiveSettings
Imports LorviLin.Engine.Config.AccountSettings.Settings

Namespace Settings.ViewModels
    ''' <summary>
    ''' Viewmodel of the Charts Tab in the Settings menu
    ''' </summary>
    Public Class ChartsTabViewModel
        Inherits NotifyPropertyChangedBase

        ' models
        Private ReadOnly _effectiveSettings As IEffectiveSettings

        <SuppressMessage("SonarLint", "S1104",
                         Justification:="Need to expose this option to front-end to listen it with commmand binding in xaml")>
        Public Property TeamSettingsCheckboxViewModel As TeamSettingsCheckboxViewModel

        Public Property IsAutoSmartFormatOn As Boolean
            Get
                Return _effectiveSettings.AutoSmartFormat
            End Get
            Set(value As Boolean)
                ' Writes and notifies only when the value actually changes, so a redundant set
                ' from the binding raises no extra notification.
                If value <> _effectiveSettings.AutoSmartFormat Then
                    _effectiveSettings.AutoSmartFormat = value
                    NotifyPropertyChanged(NameOf(IsAutoSmartFormatOn))
                End If
            End Set
        End Property

        ''' <summary>
        ''' Define the waterfall pillars as stacked or not.
        ''' </summary>
        Public Property AreWaterfallPillarsStacked As Boolean
            Get
                Return Not _effectiveSettings.ConsolidateWaterfallPillars
            End Get
            Set(value As Boolean)
                ' Stacked is the inverse of consolidated, so equality here means the requested
                ' value differs from the current one: with ConsolidateWaterfallPillars True
                ' (stacked False), setting True stores False and notifies, while setting False
                ' does nothing.
                If value = _effectiveSettings.ConsolidateWaterfallPillars Then
                    _effectiveSettings.ConsolidateWaterfallPillars = Not value
                    NotifyPropertyChanged(NameOf(AreWaterfallPillarsStacked))
                End If
            End Set
        End Property

        ''' <summary>
        ''' Define the waterfall variation as stacked or not.
        ''' </summary>
        Public Property AreWaterfallVariationsStacked As Boolean
            Get
                Return Not _effectiveSettings.ConsolidateWaterfallVariations
            End Get
            Set(value As Boolean)
                ' Uses the same inverted comparison as the pillars property, applied to
                ' ConsolidateWaterfallVariations.
                If value = _effectiveSettings.ConsolidateWaterfallVariations Then
                    _effectiveSettings.ConsolidateWaterfallVariations = Not value
                    NotifyPropertyChanged(NameOf(AreWaterfallVariationsStacked))
                End If
            End Set
        End Property

        Public Sub New(effectiveSettings As IEffectiveSettings)
            _effectiveSettings = effectiveSettings
            ' Must run after the field assignment, because the checkbox view model receives
            ' _effectiveSettings.
            TeamSettingsCheckboxViewModel = CreateTeamSettingsCheckboxViewModel()
        End Sub

        Private Function CreateTeamSettingsCheckboxViewModel() As TeamSettingsCheckboxViewModel
            ' Both interfaces are filtered by the same three property names written as plain
            ' strings, so a renamed setting no longer matches and is silently left out of the
            ' checkbox view model.
            Dim augmentedSettings As IEnumerable(Of PropertyInfo) = GetType(IEffectiveSettings).GetAllProperties().
                Where(
                       Function(prop) (prop.Name = "AutoSmartFormat") OrElse (prop.Name = "ConsolidateWaterfallPillars") OrElse (prop.Name = "ConsolidateWaterfallVariations"))

            Dim realSettings As IEnumerable(Of PropertyInfo) = GetType(ISettings).GetAllProperties().
                Where(
                       Function(prop) (prop.Name = "AutoSmartFormat") OrElse (prop.Name = "ConsolidateWaterfallPillars") OrElse (prop.Name = "ConsolidateWaterfallVariations"))

            Return New TeamSettingsCheckboxViewModel(_effectiveSettings, realSettings, augmentedSettings, AddressOf Reload, "GetAutoSmartFormatFromServer")
        End Function

        Private Sub Reload()
            ' Raises notifications for all three properties at once, so bindings re-read every
            ' value from _effectiveSettings after the checkbox view model calls back.
            NotifyPropertiesChanged(NameOf(IsAutoSmartFormatOn), NameOf(AreWaterfallPillarsStacked), NameOf(AreWaterfallVariationsStacked))
        End Sub
    End Class
End Namespace
