' Describes the account settings in their serialized form. Its enum, Boolean and numeric members
' are all nullable, so Nothing means "not given" rather than False or zero. It inherits the legacy
' members from ILegacySettings. It is the shape that SaveAccountWebSettings in IEffectiveSettings
' accepts, and its members line up by name with the non-nullable members there.
Imports LorviLin.Common.Authentication
Imports LorviLin.Common.SharePoint.DocumentLibrary
Imports LorviLin.ContentRepository.Tombstone.Services
Imports LorviLin.Engine.Config.AccountSettings.LorviLinSpecialCharts
Imports LorviLin.Engine.Config.Settings
Imports LorviLin.Engine.Config.TabPosition
Imports LorviLin.Engine.Config.LorviLinSpecialCharts
Imports LorviLin.Engine.ImportExcel
Imports LorviLin.Engine.ImportExcel.Recolor
Imports LorviLin.Engine.LibraryV2.LibraryRoots
Imports LorviLin.Common.Attributes
Imports LorviLin.Engine.Tools.AutoUpdate.WebUpdate
Imports LorviLin.Engine.Tools.MailToolbox

Namespace Config.AccountSettings.Settings

    ''' <summary>
    ''' Members are serialized, so renaming or retyping one changes the persisted shape.
    ''' </summary>
    <SerializedIn("IEffectiveSettings", Method.Serialization)>
    Public Interface ISettings
        Inherits ILegacySettings

#Region " Repository "
        Property CustomizationPathType As PathType?
#End Region

#Region " Behavior "
        Property AccountFriendlyName As String
        ''' <summary>
        ''' Named UpdateCanal here, while IEffectiveSettings exposes it as UpdateChannel.
        ''' </summary>
        Property UpdateCanal As UpdateChannel?
        Property SupportMailAddress As String
        Property DefaultMailClient As MailClient?
        ''' <summary>
        ''' Has no counterpart in IEffectiveSettings.
        ''' </summary>
        Property StatsSendPeriodInDays As Integer?
        Property DisableCustomizationLookup As Boolean?
        Property DeactivateUsageStats As Boolean?
        Property TrackLibraryMetadata As Boolean?
        Property DeactivateLorviLinRemoteDeactivation As Boolean?
        Property IManageServerName As String
        ''' <summary>
        ''' Nothing is distinct from 0.0, so a ratio of 0 stays a real stored value and is not read
        ''' as unset.
        ''' </summary>
        Property ExportResizeRatio As Double?
        Property ExportResizeChartHeight As Boolean?
        Property ExportUndoAutocolor As Boolean?
        Property ExportRestoreCommentsVisibility As Boolean?
        Property ExportCustomRecolor As Boolean?
        Property ExportRecolorSequence As List(Of RecolorAction)
        Property ExportAsPrinted As Boolean?
        Property ForceFitToPage As Boolean?
        Property ExportReplaceDestination As Boolean?
        Property ContentLocation As String
        Property DisplayTemplateBackStageView As Boolean?
        Property LorviLinTabPosition As LorviLinTabPosition?
        Property LorviLinAddInTabName As String
        Property ActivateStatsForAllRibbonClicks As Boolean?
        Property AutoSmartFormat As Boolean?
        Property DisableChartScalingFix As Boolean?
        Property SharePointApp As ActiveDirectoryAppConfigDto
        Property PowerBiApp As ActiveDirectoryAppConfigDto
        Property ContentSources As List(Of ContentSource)
        Property PhonyEmailDomain As String
        ''' <summary>
        ''' Nothing means not given, unlike FeatureToggles.None, which is an explicit empty set of
        ''' flags.
        ''' </summary>
        Property FeatureToggles As FeatureToggles?
        Property LibrarySuggestionsPath As String
        Property LibrarySuggestionsPathType As PathType?
        Property ActivateCloudStorage As Boolean?
        Property DisableDesignIdeasPane As Boolean?
        Property DoNotUseLegacyBits As Boolean?
        Property PowerBIQuality As Single?
        Property PowerBIExportFitToPage As Boolean?
        Property ConsolidateWaterfallPillars As Boolean?
        Property ConsolidateWaterfallVariations As Boolean?
        Property AzureAiApp As AzureAIAppConfig
#End Region

#Region " Special Charts "
        ''' <summary>
        ''' Both special chart options have two unset forms: Nothing here, and the enum's own NotSet
        ''' value of 0.
        ''' </summary>
        Property SpecialChartIntermediaryData As SpecialChartIntermediaryDataOptions?
        Property WaterfallSeriesColors As WaterfallSeriesColorsOptions?
#End Region

    End Interface
End Namespace
