' Supplies a full set of default account settings through the ISettings contract. The constructor
' gives a concrete value to every property except DefaultMailClient and LibraryRoots, so most of
' the Nullable options on this object read with HasValue True. LibraryRoots is computed rather
' than stored: it returns an empty list and cannot be set. Each instance builds its own lists and
' app configuration objects, so changing one instance's collections does not affect another
' instance.
Imports LorviLin.Common.SharePoint.DocumentLibrary
Imports LorviLin.Engine.Tools.AutoUpdate.WebUpdate
Imports LorviLin.Common.Config
Imports LorviLin.Common.Authentication
Imports LorviLin.ContentRepository.Tombstone.Services
Imports LorviLin.Engine.Config.TabPosition

Namespace Config.AccountSettings.Settings
''' <summary>
''' Declared Friend, so only code in the same assembly can create it; other code sees the values
''' through ISettings.
''' </summary>
Friend Class GlobalDefaultSettings
  Implements ISettings

  ''' <summary>
  ''' These two constants are fixed at compile time and become the application ids passed to
  ''' SharePointApp and PowerBiApp in the constructor.
  ''' </summary>
  Private Const SharePointAppId = "SHAREPOINT_APP_ID_PLACEHOLDER"
  Private Const PowerBiAppId = "POWERBI_APP_ID_PLACEHOLDER"

  ''' <summary>
  ''' Each property is assigned once here and has no backing logic, so a caller can overwrite any of
  ''' them after construction, except LibraryRoots, whose setter throws.
  ''' </summary>
  Sub New()
    AccountFriendlyName          = String.Empty
    ' The desktop path is copied into the property once, when the object is built; the property
    ' does not read it again later.
    RepositoryPath               = FileSystem.DesktopPath
    CustomizationPathType        = PathType.OnlineDocuments
    UpdateCanal                  = UpdateChannel.Production
    SupportMailAddress           = "support@vendor.example"
    StatsSendPeriodInDays        = 7
    DisableCustomizationLookup   = False
    DeactivateUsageStats         = False
    TrackLibraryMetadata         = False
    DeactivateLorviLinRemoteDeactivation = False
    IManageServerName            = String.Empty
    ExportResizeRatio            = 1
    ExportResizeChartHeight      = True
    ExportUndoAutocolor          = False
    ExportRestoreCommentsVisibility = False
    ExportCustomRecolor          = False
    ' A new list per instance keeps one instance's recolor sequence from being shared with, or
    ' changed through, another instance.
    ExportRecolorSequence        = New List(Of ImportExcel.Recolor.RecolorAction)()
    ExportAsPrinted              = True
    ForceFitToPage               = False
    ContentLocation              = String.Empty
    DisplayTemplateBackStageView = True
    LorviLinTabPosition           = TabPosition.LorviLinTabPosition.First
    ActivateStatsForAllRibbonClicks = False
    AutoSmartFormat              = False
    DisableChartScalingFix       = False
    LorviLinAddInTabName          = "LorviLin"
    ' SharePointApp and PowerBiApp both use EndPoints.CommonTenant as the tenant; they differ only
    ' in the application id constant and the third argument.
    SharePointApp                = New ActiveDirectoryAppConfigDto(EndPoints.CommonTenant, SharePointAppId, "https://vendor.example/demo-client-app")
    PowerBiApp                   = New ActiveDirectoryAppConfigDto(EndPoints.CommonTenant, PowerBiAppId, "https://vendor-auth.example/")
    ExportReplaceDestination     = False
    ' Starts empty rather than Nothing, so code reading ContentSources can enumerate it without a
    ' null check.
    ContentSources               = new List(Of ContentSource)()
    PhonyEmailDomain             = String.Empty
    ' The fully qualified name is needed because the property FeatureToggles has the same name as
    ' its enum type, and this line refers to the enum's None member.
    FeatureToggles               = LorviLin.Engine.Config.AccountSettings.Settings.FeatureToggles.None
    LibrarySuggestionsPath       = String.Empty
    LibrarySuggestionsPathType   = PathType.OnlineDocuments
    ActivateCloudStorage         = False
    DisableDesignIdeasPane       = true
    DoNotUseLegacyBits           = False
    PowerBITimeout               = 60
    ' The F suffix makes the literal a Single, which matches the Nullable(Of Single) type of
    ' PowerBIQuality.
    PowerBIQuality               = 2.0F
    PowerBIExportFitToPage       = True
    ConsolidateWaterfallPillars = False
    ConsolidateWaterfallVariations = False
    ' The four arguments are all empty strings.
    AzureAiApp                   = New LorviLin.Engine.Config.Settings.AzureAIAppConfig("", "", "", "")
    ' NotSet is chosen here instead of leaving the property Nothing, so HasValue is True even
    ' though no particular option is selected.
    SpecialChartIntermediaryData   = LorviLin.Engine.Config.LorviLinSpecialCharts.SpecialChartIntermediaryDataOptions.NotSet
    WaterfallSeriesColors   = LorviLin.Engine.Config.AccountSettings.LorviLinSpecialCharts.WaterfallSeriesColorsOptions.NotSet
  End Sub

  Public Property AccountFriendlyName As String Implements ISettings.AccountFriendlyName
  Public Property RepositoryPath As String Implements ISettings.RepositoryPath
  Public Property CustomizationPathType As Nullable(Of PathType) Implements ISettings.CustomizationPathType
  ''' <summary>
  ''' The getter has no backing field. Every read returns a new empty list, so additions do not
  ''' persist: after settings.LibraryRoots.Add(x), a second read of settings.LibraryRoots has Count
  ''' 0.
  ''' </summary>
  Public Property LibraryRoots As List(Of LibraryV2.LibraryRoots.LibraryRootSettings) Implements ISettings.LibraryRoots
    Get
      return new List(Of LibraryV2.LibraryRoots.LibraryRootSettings)
    End Get
    Set(value As List(Of LibraryV2.LibraryRoots.LibraryRootSettings))
      ' Any assignment through this class or through ISettings throws NotSupportedException. For
      ' this reason the constructor does not assign LibraryRoots.
      Throw New NotSupportedException()
    End Set
  End Property
  Public Property UpdateCanal As Nullable(Of UpdateChannel) Implements ISettings.UpdateCanal
  Public Property SupportMailAddress As String Implements ISettings.SupportMailAddress
  ''' <summary>
  ''' DefaultMailClient is the only stored property that the constructor leaves unassigned, so its
  ''' HasValue is False until a caller sets it.
  ''' </summary>
  Public Property DefaultMailClient As Nullable(Of Tools.MailToolbox.MailClient) Implements ISettings.DefaultMailClient
  Public Property StatsSendPeriodInDays As Nullable(Of Integer) Implements ISettings.StatsSendPeriodInDays
  Public Property DisableCustomizationLookup As Nullable(Of Boolean) Implements ISettings.DisableCustomizationLookup
  Public Property DeactivateUsageStats As Nullable(Of Boolean) Implements ISettings.DeactivateUsageStats
  Public Property TrackLibraryMetadata As Nullable(Of Boolean) Implements ISettings.TrackLibraryMetadata
  Public Property DeactivateLorviLinRemoteDeactivation As Nullable(Of Boolean) Implements ISettings.DeactivateLorviLinRemoteDeactivation
  Public Property IManageServerName As String Implements ISettings.IManageServerName
  Public Property ExportResizeRatio As Nullable(Of Double) Implements ISettings.ExportResizeRatio
  Public Property ExportResizeChartHeight As Nullable(Of Boolean) Implements ISettings.ExportResizeChartHeight
  Public Property ExportUndoAutocolor As Nullable(Of Boolean) Implements ISettings.ExportUndoAutocolor
  Public Property ExportRestoreCommentsVisibility As Nullable(Of Boolean) Implements ISettings.ExportRestoreCommentsVisibility
  Public Property ExportCustomRecolor As Nullable(Of Boolean) Implements ISettings.ExportCustomRecolor
  Public Property ExportRecolorSequence As List(Of ImportExcel.Recolor.RecolorAction) Implements ISettings.ExportRecolorSequence
  Public Property ExportAsPrinted As Nullable(Of Boolean) Implements ISettings.ExportAsPrinted
  Public Property ForceFitToPage As Nullable(Of Boolean) Implements ISettings.ForceFitToPage
  Public Property ExportReplaceDestination As Nullable(Of Boolean) Implements ISettings.ExportReplaceDestination
  Public Property ContentLocation As String Implements ISettings.ContentLocation
  Public Property DisplayTemplateBackStageView As Nullable(Of Boolean) Implements ISettings.DisplayTemplateBackStageView
  Public Property LorviLinTabPosition As Nullable(Of LorviLinTabPosition) Implements ISettings.LorviLinTabPosition
  Public Property LorviLinAddInTabName As String Implements ISettings.LorviLinAddInTabName
  Public Property ActivateStatsForAllRibbonClicks As Nullable(Of Boolean) Implements ISettings.ActivateStatsForAllRibbonClicks
  Public Property AutoSmartFormat As Nullable(Of Boolean) Implements ISettings.AutoSmartFormat
  Public Property DisableChartScalingFix As Nullable(Of Boolean) Implements ISettings.DisableChartScalingFix
  Public Property SharePointApp As ActiveDirectoryAppConfigDto Implements ISettings.SharePointApp
  Public Property PowerBiApp As ActiveDirectoryAppConfigDto Implements ISettings.PowerBiApp
  Public Property ContentSources As List(Of ContentSource) Implements ISettings.ContentSources
  Public Property PhonyEmailDomain As String Implements ISettings.PhonyEmailDomain
  Public Property FeatureToggles As Nullable(Of FeatureToggles) Implements ISettings.FeatureToggles
  Public Property LibrarySuggestionsPath As String Implements ISettings.LibrarySuggestionsPath
  Public Property LibrarySuggestionsPathType As Nullable(Of PathType) Implements ISettings.LibrarySuggestionsPathType
  Public Property ActivateCloudStorage As Nullable(Of Boolean) Implements ISettings.ActivateCloudStorage
  Public Property DisableDesignIdeasPane As Nullable(Of Boolean) Implements ISettings.DisableDesignIdeasPane
  Public Property DoNotUseLegacyBits As Nullable(Of Boolean) Implements ISettings.DoNotUseLegacyBits
  Public Property PowerBITimeout As Nullable(Of Integer) Implements ISettings.PowerBITimeout
  Public Property PowerBIQuality As Nullable(Of Single) Implements ISettings.PowerBIQuality
  Public Property PowerBIExportFitToPage As Nullable(Of Boolean) Implements ISettings.PowerBIExportFitToPage
  Public Property ConsolidateWaterfallPillars As Nullable(Of Boolean) Implements ISettings.ConsolidateWaterfallPillars
  Public Property ConsolidateWaterfallVariations As Nullable(Of Boolean) Implements ISettings.ConsolidateWaterfallVariations
  Public Property AzureAiApp As LorviLin.Engine.Config.Settings.AzureAIAppConfig Implements ISettings.AzureAiApp
  Public Property SpecialChartIntermediaryData As Nullable(Of LorviLin.Engine.Config.LorviLinSpecialCharts.SpecialChartIntermediaryDataOptions) Implements ISettings.SpecialChartIntermediaryData
  Public Property WaterfallSeriesColors As Nullable(Of LorviLin.Engine.Config.AccountSettings.LorviLinSpecialCharts.WaterfallSeriesColorsOptions) Implements ISettings.WaterfallSeriesColors
End Class
End Namespace
