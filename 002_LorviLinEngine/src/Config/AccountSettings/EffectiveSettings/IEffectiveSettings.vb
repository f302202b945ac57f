' Defines the settings other code reads once values are resolved. Nearly every member mirrors one
' in ISettings, but with a non-nullable type, so readers get a plain value instead of Nothing. The
' Write region is the way back out. SaveAccountWebSettings accepts the nullable ISettings shape.
' The reset members clear either all user settings or a single one chosen by reflection.
Imports LorviLin.Common.Authentication
Imports LorviLin.Common.SharePoint.DocumentLibrary
Imports LorviLin.ContentRepository.Tombstone.Services
Imports LorviLin.Engine.Config.AccountSettings.Settings
Imports LorviLin.Engine.Config.Settings
Imports LorviLin.Engine.Config.TabPosition
Imports LorviLin.Engine.Config.LorviLinSpecialCharts
Imports LorviLin.Engine.ImportExcel
Imports LorviLin.Engine.ImportExcel.Recolor
Imports LorviLin.Engine.LibraryV2.LibraryRoots
Imports LorviLin.Engine.Tools.AutoUpdate.WebUpdate
Imports LorviLin.Engine.Tools.MailToolbox

Namespace Config.AccountSettings.EffectiveSettings
    Public Interface IEffectiveSettings

#Region " Repository "
        Property RepositoryPath As String
        ''' <summary>
        ''' Read-only here, while ISettings declares it writable and nullable.
        ''' </summary>
        ReadOnly Property CustomizationPathType As PathType
        Property LibraryRoots As List(Of LibraryRootSettings)
#End Region

#Region " Behavior "
        Property AccountFriendlyName As String
        ''' <summary>
        ''' Named UpdateChannel here but UpdateCanal in ISettings, so the two do not pair up by
        ''' name.
        ''' </summary>
        Property UpdateChannel As UpdateChannel
        Property SupportMailAddress As String
        Property DefaultMailClient As MailClient?
        Property DisableCustomizationLookup As Boolean
        Property DeactivateUsageStats As Boolean
        ''' <summary>
        ''' Read-only, with no ISettings counterpart, beside the writable DeactivateUsageStats.
        ''' </summary>
        ReadOnly Property WebDeactivateUsageStats As Boolean
        Property TrackLibraryMetadata As Boolean
        Property DeactivateLorviLinRemoteDeactivation As Boolean
        Property IManageServerName As String
        Property ExportResizeRatio As Double
        Property ExportResizeChartHeight As Boolean
        Property ExportUndoAutocolor As Boolean
        Property ExportRestoreCommentsVisibility As Boolean
        Property ExportCustomRecolor As Boolean
        Property ExportRecolorSequence As List(Of RecolorAction)
        Property ExportAsPrinted As Boolean
        Property ForceFitToPage As Boolean
        Property ContentLocation As String
        Property DisplayTemplateBackStageView As Boolean
        Property LorviLinTabPosition As LorviLinTabPosition
        Property LorviLinAddInTabName As String
        Property ActivateStatsForAllRibbonClicks As Boolean
        Property AutoSmartFormat As Boolean
        Property DisableChartScalingFix As Boolean
        Property SharePointApp As ActiveDirectoryAppConfigDto
        Property PowerBiApp As ActiveDirectoryAppConfigDto
        Property ExportReplaceDestination As Boolean
        Property ContentSources As List(Of ContentSource)
        Property PhonyEmailDomain As String
        Property FeatureToggles As FeatureToggles
        Property LibrarySuggestionsPath As String
        Property LibrarySuggestionsPathType As PathType
        Property ActivateCloudStorage As Boolean
        Property DisableDesignIdeasPane As Boolean
        ''' <summary>
        ''' Spelled DoNotUseLegacyBITS here and DoNotUseLegacyBits in ISettings; VB itself ignores
        ''' case, but reflection lookups by name are case-sensitive by default.
        ''' </summary>
        Property DoNotUseLegacyBITS As Boolean
        ''' <summary>
        ''' Plain Integer here, while the stored value is the nullable PowerBITimeout of
        ''' ILegacySettings.
        ''' </summary>
        Property PowerBITimeout As Integer
        Property PowerBIQuality As Single
        Property PowerBIExportFitToPage As Boolean
        Property ConsolidateWaterfallPillars As Boolean
        Property ConsolidateWaterfallVariations As Boolean
        Property AzureAiApp As AzureAIAppConfig
#End Region

#Region " Special Charts "
        Property SpecialChartIntermediaryData As SpecialChartIntermediaryDataOptions
        ''' <summary>
        ''' Only partly qualified because its namespace is not imported; the name resolves relative
        ''' to the enclosing Config.AccountSettings namespace.
        ''' </summary>
        Property WaterfallSeriesColors As LorviLinSpecialCharts.WaterfallSeriesColorsOptions
#End Region

#Region " Write "
        ''' <summary>
        ''' Takes the nullable ISettings shape, so members left as Nothing stay distinguishable from
        ''' members set to False or zero.
        ''' </summary>
        Sub SaveAccountWebSettings(persistableSettings As ISettings)
        Sub ResetUserSettings()
        ''' <summary>
        ''' The setting to reset arrives as reflection metadata rather than as a named member.
        ''' </summary>
        Sub ResetUserSetting(prop As Reflection.PropertyInfo)
#End Region
    End Interface

End Namespace
