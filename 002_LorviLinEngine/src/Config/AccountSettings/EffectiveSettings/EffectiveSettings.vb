' Resolves each account setting by asking a fixed chain of sources in priority order and returning
' the first value that is not Nothing. The chain is user overrides, then account web settings,
' then default account settings, then legacy settings, then global defaults. Every getter goes
' through the private [Get] helper, which also filters the chain by the interface its selector
' takes, so ISettings lookups ignore any source that implements only ILegacySettings. Setters
' write only to the user override source and save it at once, so a user value hides every lower
' source until it is reset to Nothing. Web settings are replaced as a whole through
' SaveAccountWebSettings, and the constructor fixes the chain order that [Get] relies on.
Imports System.Reflection
Imports LorviLin.Common
Imports LorviLin.Engine.Config.AccountSettings.Settings
Imports LorviLin.Engine.ImportExcel.Recolor
Imports LorviLin.Engine.LibraryV2.LibraryRoots
Imports LorviLin.Engine.LibraryV2.Settings
Imports LorviLin.Engine.Tools.AutoUpdate.WebUpdate
Imports LorviLin.Engine.Tools.MailToolbox
Imports LorviLin.Engine.Tools.NinjectHelpers
Imports LorviLin.Common.Extensions

Namespace Config.AccountSettings.EffectiveSettings
''' <summary>
''' Give the right value according to the availalbles settings (user defined, account settings, web defined, ...)
''' </summary>
''' <remarks></remarks>
Public Class EffectiveSettings
    Implements IEffectiveSettings

    ''' <summary>
    ''' Resolves the interface from the Ninject kernel on every read; whether callers share one
    ''' object depends on the kernel binding, not on this property.
    ''' </summary>
    Public Shared ReadOnly Property Instance As IEffectiveSettings
        Get
            Return NinjectKernel.Get(Of IEffectiveSettings)()
        End Get
    End Property

    'Read and write settings are handle by: 
    '       - User OverriddenSettings 
    '       - Default Settings
    Private ReadOnly _userOverriddenSettings As IPersistableSettings
    ''' <summary>
    ''' Kept in its own field so SaveAccountWebSettings can overwrite and save it; it is also the
    ''' second entry in the lookup chain.
    ''' </summary>
    Private ReadOnly _accountWebSettings As IPersistableSettings

    ''' <summary>
    ''' Built by the constructor, highest priority first; index 0 must stay the user override source
    ''' because [Get] skips exactly one entry to ignore user values.
    ''' </summary>
    Private ReadOnly _orderedSettings As List(Of ILegacySettings)


#Region "Read & Write Settings"
    ''' <summary>
    ''' Readable through the chain, but assigning throws NotSupportedException, so no user override
    ''' can ever be stored for this setting.
    ''' </summary>
    Public Property AccountFriendlyName As String Implements IEffectiveSettings.AccountFriendlyName
        Get
            Return [Get](Function(settings As ISettings) settings.AccountFriendlyName)
        End Get
        Set(value As String)
            Throw New NotSupportedException()
        End Set
    End Property

    Public Property RepositoryPath As String Implements IEffectiveSettings.RepositoryPath
        Get
            ' The selector takes ILegacySettings, so every source in the chain, the legacy one
            ' included, can supply the path.
            Dim rawPath = [Get](Function(settings As ILegacySettings) settings.RepositoryPath)

            ' Needed because ExpandEnvironmentVariables throws on Nothing; a path missing from all
            ' sources stays Nothing.
            If rawPath Is Nothing Then Return Nothing

            ' Expansion happens on every read while the setter stores the raw text, so a stored
            ' "%USERPROFILE%\Lib" comes back with the current profile folder in place of the
            ' variable.
            Return Environment.ExpandEnvironmentVariables(rawPath)
        End Get
        Set(value As String)
            ' Every setter in this region has this shape: write to the user override source only,
            ' then save, so each assignment is persisted by itself and setting several values
            ' costs one save each.
            _userOverriddenSettings.RepositoryPath = value
            _userOverriddenSettings.Save()
        End Set
    End Property

    Public ReadOnly Property CustomizationPathType As SharePoint.DocumentLibrary.PathType Implements IEffectiveSettings.CustomizationPathType
        Get
            ' When no ISettings source holds a path type, If falls back to PathType.Url instead of
            ' returning an empty nullable.
            Return If([Get](Function(settings As ISettings) settings.CustomizationPathType),
                      SharePoint.DocumentLibrary.PathType.Url)
        End Get
    End Property

    Public Property LibraryRoots As List(Of LibraryRootSettings) Implements IEffectiveSettings.LibraryRoots
        Get
            Dim libraryRootSettings = [Get](Function(settings As ILegacySettings) settings.LibraryRoots)

            ' Empty roots are filtered out on each read before the list reaches callers, whichever
            ' source supplied it.
            LibraryRootsNormalizer.FilterOutEmptyLibraryRoots(libraryRootSettings)

            Return libraryRootSettings
        End Get
        Set(value As List(Of LibraryRootSettings))
            ' Assigning Nothing stores Nothing, which [Get] treats as unset, so the roots from
            ' lower sources show through again; the same holds for every reference-typed setter
            ' here.
            _userOverriddenSettings.LibraryRoots = value
            _userOverriddenSettings.Save()
        End Set
    End Property

    Public Property UpdateChannel As UpdateChannel Implements IEffectiveSettings.UpdateChannel
        Get
            ' .Value unwraps the nullable result; if no ISettings source holds a channel, [Get]
            ' returns Nothing and .Value throws InvalidOperationException. The same holds for
            ' every getter that ends in .Value, so at least one source must define each of those
            ' settings.
            Return [Get](Function(settings As ISettings) settings.UpdateCanal).Value
        End Get
        Set(value As UpdateChannel)
            _userOverriddenSettings.UpdateCanal = value
            _userOverriddenSettings.Save()
        End Set
    End Property

    Public Property SupportMailAddress As String Implements IEffectiveSettings.SupportMailAddress
        Get
            Return [Get](Function(settings As ISettings) settings.SupportMailAddress)
        End Get
        Set(value As String)
            _userOverriddenSettings.SupportMailAddress = value
            _userOverriddenSettings.Save()
        End Set
    End Property

    Public Property DefaultMailClient As MailClient? Implements IEffectiveSettings.DefaultMailClient
        Get
            ' Unlike most value-typed settings, the nullable comes back as is, so callers get
            ' Nothing when no source defines a mail client.
            Return [Get](Function(settings As ISettings) settings.DefaultMailClient)
        End Get
        Set(value As MailClient?)
            _userOverriddenSettings.DefaultMailClient = value
            _userOverriddenSettings.Save()
        End Set
    End Property

    Public Property DisableCustomizationLookup As Boolean Implements IEffectiveSettings.DisableCustomizationLookup
        Get
            Return [Get](Function(settings As ISettings) settings.DisableCustomizationLookup).Value
        End Get
        Set(value As Boolean)
            _userOverriddenSettings.DisableCustomizationLookup = value
            _userOverriddenSettings.Save()
        End Set
    End Property

    Public Property DeactivateUsageStats As Boolean Implements IEffectiveSettings.DeactivateUsageStats
        Get
            'If the settings is enforced from the web, it will always be consider to true
            If WebDeactivateUsageStats Then Return True

            ' When the non-user sources do not force it, the full chain decides. Only the user can
            ' turn stats off this way, and the user cannot turn them back on once a non-user
            ' source says True. Example: user False and web True gives True; user True and web
            ' False gives True from the user; user False and web False gives False.
            Return [Get](Function(settings As ISettings) settings.DeactivateUsageStats).Value
        End Get
        Set(value As Boolean)
            _userOverriddenSettings.DeactivateUsageStats = value
            _userOverriddenSettings.Save()
        End Set
    End Property

    Public ReadOnly Property WebDeactivateUsageStats As Boolean Implements IEffectiveSettings.WebDeactivateUsageStats
        Get
            ' Passing True skips the user override entry. The read starts at account web settings
            ' and falls back to default account, legacy (only if it implements ISettings) and
            ' global defaults, so the value can come from a default source when the web settings
            ' leave it unset.
            Return [Get](Function(settings As ISettings) settings.DeactivateUsageStats, True).Value
        End Get
    End Property

    Public Property TrackLibraryMetadata As Boolean Implements IEffectiveSettings.TrackLibraryMetadata
        Get
            Return [Get](Function(settings As ISettings) settings.TrackLibraryMetadata).Value
        End Get
        Set(value As Boolean)
            _userOverriddenSettings.TrackLibraryMetadata = value
            _userOverriddenSettings.Save()
        End Set
    End Property

    Public Property DeactivateLorviLinRemoteDeactivation As Boolean Implements IEffectiveSettings.DeactivateLorviLinRemoteDeactivation
        Get
            Return [Get](Function(settings As ISettings) settings.DeactivateLorviLinRemoteDeactivation).Value
        End Get
        Set(value As Boolean)
            _userOverriddenSettings.DeactivateLorviLinRemoteDeactivation = value
            _userOverriddenSettings.Save()
        End Set
    End Property

    Public Property IManageServerName As String Implements IEffectiveSettings.IManageServerName
        Get
            Return [Get](Function(settings As ISettings) settings.IManageServerName)
        End Get
        Set(value As String)
            _userOverriddenSettings.IManageServerName = value
            _userOverriddenSettings.Save()
        End Set
    End Property

    Public Property ExportResizeRatio As Double Implements IEffectiveSettings.ExportResizeRatio
        Get
            ' No range check happens here, so whatever ratio the winning source holds, such as 0
            ' or a negative number, is passed on unchanged.
            Return [Get](Function(settings As ISettings) settings.ExportResizeRatio).Value
        End Get
        Set(value As Double)
            _userOverriddenSettings.ExportResizeRatio = value
            _userOverriddenSettings.Save()
        End Set
    End Property

    Public Property ExportResizeChartHeight As Boolean Implements IEffectiveSettings.ExportResizeChartHeight
        Get
            Return [Get](Function(settings As ISettings) settings.ExportResizeChartHeight).Value
        End Get
        Set(value As Boolean)
            _userOverriddenSettings.ExportResizeChartHeight = value
            _userOverriddenSettings.Save()
        End Set
    End Property

    Public Property ExportUndoAutocolor As Boolean Implements IEffectiveSettings.ExportUndoAutocolor
        Get
            Return [Get](Function(settings As ISettings) settings.ExportUndoAutocolor).Value
        End Get
        Set(value As Boolean)
            _userOverriddenSettings.ExportUndoAutocolor = value
            _userOverriddenSettings.Save()
        End Set
    End Property

    Public Property ExportRestoreCommentsVisibility As Boolean Implements IEffectiveSettings.ExportRestoreCommentsVisibility
        Get
            Return [Get](Function(settings As ISettings) settings.ExportRestoreCommentsVisibility).Value
        End Get
        Set(value As Boolean)
            _userOverriddenSettings.ExportRestoreCommentsVisibility = value
            _userOverriddenSettings.Save()
        End Set
    End Property

    Public Property ExportCustomRecolor As Boolean Implements IEffectiveSettings.ExportCustomRecolor
        Get
            Return [Get](Function(settings As ISettings) settings.ExportCustomRecolor).Value
        End Get
        Set(value As Boolean)
            _userOverriddenSettings.ExportCustomRecolor = value
            _userOverriddenSettings.Save()
        End Set
    End Property

    Public Property ExportRecolorSequence As List(Of RecolorAction) Implements IEffectiveSettings.ExportRecolorSequence
        Get
            ' The winning source's list is returned whole; an empty list is not Nothing, so an
            ' empty sequence saved by the user hides any sequence held by lower sources.
            Return [Get](Function(settings As ISettings) settings.ExportRecolorSequence)
        End Get
        Set(value As List(Of RecolorAction))
            _userOverriddenSettings.ExportRecolorSequence = value
            _userOverriddenSettings.Save()
        End Set
    End Property

    Public Property ExportAsPrinted As Boolean Implements IEffectiveSettings.ExportAsPrinted
        Get
            Return [Get](Function(settings As ISettings) settings.ExportAsPrinted).Value
        End Get
        Set(value As Boolean)
            _userOverriddenSettings.ExportAsPrinted = value
            _userOverriddenSettings.Save()
        End Set
    End Property

    Public Property ForceFitToPage As Boolean Implements IEffectiveSettings.ForceFitToPage
        Get
            Return [Get](Function(settings As ISettings) settings.ForceFitToPage).Value
        End Get
        Set(value As Boolean)
            _userOverriddenSettings.ForceFitToPage = value
            _userOverriddenSettings.Save()
        End Set
    End Property

    Public Property ExportReplaceDestination As Boolean Implements IEffectiveSettings.ExportReplaceDestination
        Get
            Return [Get](Function(settings As ISettings) settings.ExportReplaceDestination).Value
        End Get
        Set(value As Boolean)
            _userOverriddenSettings.ExportReplaceDestination = value
            _userOverriddenSettings.Save()
        End Set
    End Property

    Public Property ContentLocation As String Implements IEffectiveSettings.ContentLocation
        Get
            Return [Get](Function(settings As ISettings) settings.ContentLocation)
        End Get
        Set(value As String)
            _userOverriddenSettings.ContentLocation = value
            _userOverriddenSettings.Save()
        End Set
    End Property

    Public Property DisplayTemplateBackStageView As Boolean Implements IEffectiveSettings.DisplayTemplateBackStageView
        Get
            Return [Get](Function(settings As ISettings) settings.DisplayTemplateBackStageView).Value
        End Get
        Set(value As Boolean)
            _userOverriddenSettings.DisplayTemplateBackStageView = value
            _userOverriddenSettings.Save()
        End Set
    End Property

    Public Property LorviLinAddInTabName As String Implements IEffectiveSettings.LorviLinAddInTabName
        Get
            Return [Get](Function(settings As ISettings) settings.LorviLinAddInTabName)
        End Get
        Set(value As String)
            _userOverriddenSettings.LorviLinAddInTabName = value
            _userOverriddenSettings.Save()
        End Set
    End Property

    Public Property LorviLinTabPosition As Config.TabPosition.LorviLinTabPosition Implements IEffectiveSettings.LorviLinTabPosition
        Get
            Return [Get](Function(settings As ISettings) settings.LorviLinTabPosition).Value
        End Get
        Set(value As Config.TabPosition.LorviLinTabPosition)
            _userOverriddenSettings.LorviLinTabPosition = value
            _userOverriddenSettings.Save()
        End Set
    End Property

    Public Property ActivateStatsForAllRibbonClicks As Boolean Implements IEffectiveSettings.ActivateStatsForAllRibbonClicks
        Get
            Return [Get](Function(settings As ISettings) settings.ActivateStatsForAllRibbonClicks).Value
        End Get
        Set(value As Boolean)
            _userOverriddenSettings.ActivateStatsForAllRibbonClicks = value
            _userOverriddenSettings.Save()
        End Set
    End Property

    Public Property AutoSmartFormat As Boolean Implements IEffectiveSettings.AutoSmartFormat
        Get
            Return [Get](Function(settings As ISettings) settings.AutoSmartFormat).Value
        End Get
        Set(value As Boolean)
            _userOverriddenSettings.AutoSmartFormat = value
            _userOverriddenSettings.Save()
        End Set
    End Property

    Public Property DisableChartScalingFix As Boolean Implements IEffectiveSettings.DisableChartScalingFix
        Get
            Return [Get](Function(settings As ISettings) settings.DisableChartScalingFix).Value
        End Get
        Set(value As Boolean)
            _userOverriddenSettings.DisableChartScalingFix = value
            _userOverriddenSettings.Save()
        End Set
    End Property

    Public Property SharePointApp As Authentication.ActiveDirectoryAppConfigDto Implements IEffectiveSettings.SharePointApp
        Get
            ' The first source with a non-Nothing configuration supplies the whole object; fields
            ' it leaves empty are not filled from lower sources.
            Return [Get](Function(settings As ISettings) settings.SharePointApp)
        End Get
        Set(value As Authentication.ActiveDirectoryAppConfigDto)
            _userOverriddenSettings.SharePointApp = value
            _userOverriddenSettings.Save()
        End Set
    End Property

    Public Property PowerBiApp As Authentication.ActiveDirectoryAppConfigDto Implements IEffectiveSettings.PowerBiApp
        Get
            Return [Get](Function(settings As ISettings) settings.PowerBiApp)
        End Get
        Set(value As Authentication.ActiveDirectoryAppConfigDto)
            _userOverriddenSettings.PowerBiApp = value
            _userOverriddenSettings.Save()
        End Set
    End Property

    Public Property AzureAiApp As Config.Settings.AzureAIAppConfig Implements IEffectiveSettings.AzureAiApp
        Get
            Return [Get](Function(settings As ISettings) settings.AzureAiApp)
        End Get
        Set(value As Config.Settings.AzureAIAppConfig)
            _userOverriddenSettings.AzureAiApp = value
            _userOverriddenSettings.Save()
        End Set
    End Property

    Public Property ContentSources As List(Of ContentRepository.Tombstone.Services.ContentSource) Implements IEffectiveSettings.ContentSources
        Get
            Return [Get](Function(settings As ISettings) settings.ContentSources)
        End Get
        Set(value As List(Of ContentRepository.Tombstone.Services.ContentSource))
            _userOverriddenSettings.ContentSources = value
            _userOverriddenSettings.Save()
        End Set
    End Property

    Public Property PhonyEmailDomain As String Implements IEffectiveSettings.PhonyEmailDomain
        Get
            Return [Get](Function(settings As ISettings) settings.PhonyEmailDomain)
        End Get
        Set(value As String)
            _userOverriddenSettings.PhonyEmailDomain = value
            _userOverriddenSettings.Save()
        End Set
    End Property

    Public Property FeatureToggles As FeatureToggles Implements IEffectiveSettings.FeatureToggles
        Get
            ' Resolved as one unit: the first source with toggles supplies all of them, and
            ' toggles are not merged across sources.
            Return [Get](Function(settings As ISettings) settings.FeatureToggles).Value
        End Get
        Set(value As FeatureToggles)
            _userOverriddenSettings.FeatureToggles = value
            _userOverriddenSettings.Save()
        End Set
    End Property

    Public Property LibrarySuggestionsPath As String Implements IEffectiveSettings.LibrarySuggestionsPath
        Get
            Return [Get](Function(settings As ISettings) settings.LibrarySuggestionsPath)
        End Get
        Set(value As String)
            _userOverriddenSettings.LibrarySuggestionsPath = value
            _userOverriddenSettings.Save()
        End Set
    End Property

    Public Property LibrarySuggestionsPathType As SharePoint.DocumentLibrary.PathType Implements IEffectiveSettings.LibrarySuggestionsPathType
        Get
            ' Same Url fallback as the customization path type. The setter's parameter is not
            ' nullable, so this property cannot store Nothing to clear the override;
            ' ResetUserSetting does that.
            Return If([Get](Function(settings As ISettings) settings.LibrarySuggestionsPathType),
                      SharePoint.DocumentLibrary.PathType.Url)
        End Get
        Set(value As SharePoint.DocumentLibrary.PathType)
            _userOverriddenSettings.LibrarySuggestionsPathType = value
            _userOverriddenSettings.Save()
        End Set
    End Property

    Public Property ActivateCloudStorage As Boolean Implements IEffectiveSettings.ActivateCloudStorage
        Get
            Return [Get](Function(settings As ISettings) settings.ActivateCloudStorage).Value
        End Get
        Set(value As Boolean)
            _userOverriddenSettings.ActivateCloudStorage = value
            _userOverriddenSettings.Save()
        End Set
    End Property

    Public Property DisableDesignIdeasPane As Boolean Implements IEffectiveSettings.DisableDesignIdeasPane
        Get
            Return [Get](Function(settings As ISettings) settings.DisableDesignIdeasPane).Value
        End Get
        Set(value As Boolean)
            _userOverriddenSettings.DisableDesignIdeasPane = value
            _userOverriddenSettings.Save()
        End Set
    End Property

    Public Property DoNotUseLegacyBITS As Boolean Implements IEffectiveSettings.DoNotUseLegacyBITS
        Get
            Return [Get](Function(settings As ISettings) settings.DoNotUseLegacyBITS).Value
        End Get
        Set(value As Boolean)
            _userOverriddenSettings.DoNotUseLegacyBITS = value
            _userOverriddenSettings.Save()
        End Set
    End Property

    Public Property PowerBITimeout As Integer Implements IEffectiveSettings.PowerBITimeout
        Get
            ' The only value-typed getter with an ILegacySettings selector, so a timeout held by
            ' the legacy source is used even when no ISettings source defines one.
            Return [Get](Function(settings As ILegacySettings) settings.PowerBITimeout).Value
        End Get
        Set(value As Integer)
            _userOverriddenSettings.PowerBITimeout = value
            _userOverriddenSettings.Save()
        End Set
    End Property

    Public Property PowerBIQuality As Single Implements IEffectiveSettings.PowerBIQuality
        Get
            Return [Get](Function(settings As ISettings) settings.PowerBIQuality).Value
        End Get
        Set(value As Single)
            _userOverriddenSettings.PowerBIQuality = value
            _userOverriddenSettings.Save()
        End Set
    End Property

    Public Property PowerBIExportFitToPage As Boolean Implements IEffectiveSettings.PowerBIExportFitToPage
        Get
            Return [Get](Function(settings As ISettings) settings.PowerBIExportFitToPage).Value
        End Get
        Set(value As Boolean)
            _userOverriddenSettings.PowerBIExportFitToPage = value
            _userOverriddenSettings.Save()
        End Set
    End Property

    Public Property ConsolidateWaterfallPillars As Boolean Implements IEffectiveSettings.ConsolidateWaterfallPillars
        Get
            Return [Get](Function(settings As ISettings) settings.ConsolidateWaterfallPillars).Value
        End Get
        Set(value As Boolean)
            _userOverriddenSettings.ConsolidateWaterfallPillars = value
            _userOverriddenSettings.Save()
        End Set
    End Property

    Public Property ConsolidateWaterfallVariations As Boolean Implements IEffectiveSettings.ConsolidateWaterfallVariations
        Get
            Return [Get](Function(settings As ISettings) settings.ConsolidateWaterfallVariations).Value
        End Get
        Set(value As Boolean)
            _userOverriddenSettings.ConsolidateWaterfallVariations = value
            _userOverriddenSettings.Save()
        End Set
    End Property

    Public Property SpecialChartIntermediaryData As Config.LorviLinSpecialCharts.SpecialChartIntermediaryDataOptions Implements IEffectiveSettings.SpecialChartIntermediaryData
        Get
            Return [Get](Function(settings As ISettings) settings.SpecialChartIntermediaryData).Value
        End Get
        Set(value As Config.LorviLinSpecialCharts.SpecialChartIntermediaryDataOptions)
            _userOverriddenSettings.SpecialChartIntermediaryData = value
            _userOverriddenSettings.Save()
        End Set
    End Property

    Public Property WaterfallSeriesColors As Config.AccountSettings.LorviLinSpecialCharts.WaterfallSeriesColorsOptions Implements IEffectiveSettings.WaterfallSeriesColors
        Get
            Return [Get](Function(settings As ISettings) settings.WaterfallSeriesColors).Value
        End Get
        Set(value As Config.AccountSettings.LorviLinSpecialCharts.WaterfallSeriesColorsOptions)
            ' An assigned value is stored even when it equals the inherited one, so later changes
            ' in lower sources stop showing through until this user setting is reset.
            _userOverriddenSettings.WaterfallSeriesColors = value
            _userOverriddenSettings.Save()
        End Set
    End Property
#End Region

    ''' <summary>
    ''' The parameters arrive in a different order from the lookup priority; the list below puts
    ''' them in priority order.
    ''' </summary>
    Public Sub New(globalDefaultSettings As ISettings, legacySettings As ILegacySettings, defaultAccountSettings As ISettings, accountWebSettings As IPersistableSettings, userOverriddenSettings As IPersistableSettings)
        _userOverriddenSettings = userOverriddenSettings
        _accountWebSettings = accountWebSettings
        Dim orderedSettings As New List(Of ILegacySettings)
        ' Must be added first: WebDeactivateUsageStats ignores user values through [Get], which
        ' skips only the first entry.
        orderedSettings.Add(_userOverriddenSettings)
        orderedSettings.Add(_accountWebSettings)
        orderedSettings.Add(defaultAccountSettings)
        orderedSettings.Add(legacySettings)
        orderedSettings.Add(globalDefaultSettings)
        _orderedSettings = orderedSettings
    End Sub

    Public Sub SaveAccountWebSettings(newSettings As ISettings) Implements IEffectiveSettings.SaveAccountWebSettings
        ' Every ISettings property is copied, including those that are Nothing in newSettings, so
        ' a property the new web settings leave unset clears the earlier web value rather than
        ' keeping it.
        CopySettings(newSettings, _accountWebSettings)
        _accountWebSettings.Save()
    End Sub

    ''' <summary>
    ''' Each property that GetAllProperties lists for ISettings is read from source and written to
    ''' destination without conversion, so destination must accept a value for every one of them.
    ''' </summary>
    Private Shared Sub CopySettings(source As ISettings, destination As ISettings)
        For Each prop In GetType(ISettings).GetAllProperties
            Dim propValue = prop.GetValue(source)
            prop.SetValue(destination, propValue)
        Next
    End Sub

    Public Sub ResetUserSettings() Implements IEffectiveSettings.ResetUserSettings
        For Each prop In GetType(ISettings).GetAllProperties
            ' Setting each property to Nothing makes [Get] pass over this source, so every value
            ' falls back to account web, default account, legacy or global settings.
            prop.SetValue(_userOverriddenSettings, Nothing)
        Next

        ' Saved once, after all properties are cleared, rather than once per property.
        _userOverriddenSettings.Save()
    End Sub

    Public Sub ResetUserSetting(prop As PropertyInfo) Implements IEffectiveSettings.ResetUserSetting
        ' prop must be settable on the user override object, such as a property taken from
        ' GetType(ISettings); the cleared value is saved at once.
        prop.SetValue(_userOverriddenSettings, Nothing)

        _userOverriddenSettings.Save()
    End Sub

    ''' <summary>
    ''' TS chooses which sources can answer (ISettings or ILegacySettings), and TT is the type the
    ''' selector reads. When skipUserOverriddenSettings is True, the first entry of the chain is
    ''' ignored.
    ''' </summary>
    Private Function [Get](Of TS As ILegacySettings, TT)(selector As Func(Of TS, TT),
                                                         Optional skipUserOverriddenSettings As Boolean = False) As TT

        ' Typed as the non-generic IEnumerable so both the full list and the Skip(1) sequence fit
        ' in one variable; OfType restores typing below.
        Dim settingsBooks As IEnumerable
        If Not skipUserOverriddenSettings Then
            settingsBooks = _orderedSettings
        Else
            ' Drops the user override source, which is only correct while the constructor keeps it
            ' at index 0.
            settingsBooks = _orderedSettings.Skip(1)
        End If


        ' OfType keeps and casts the sources that implement TS, Select reads lazily, and
        ' FirstOrDefault stops at the first value that is not Nothing, so lower sources are not
        ' read once a higher one answers. Example: user Nothing, web Nothing and default account
        ' True gives True without touching legacy or global settings. If nothing is found, the
        ' result is Nothing. If TT is a non-nullable value type, the check always passes and the
        ' first matching source wins.
        Return settingsBooks.OfType(Of TS).Select(selector).FirstOrDefault(Function(value As TT) value IsNot Nothing)
    End Function
End Class
End Namespace
