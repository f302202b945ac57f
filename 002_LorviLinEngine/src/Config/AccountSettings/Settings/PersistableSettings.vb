' Holds one flat set of settings, most of them nullable, that are loaded from and saved to a
' single JSON file with Newtonsoft.Json. From reads the file and remembers its location in _file,
' and Save later writes the whole instance back to that same path. Nullable types let a value
' absent from the file stay Nothing instead of defaulting to False or 0. When the file is missing
' or cannot be read, the result is an empty instance that is still bound to the file, so the
' caller always gets an object it can fill and save.
Imports System.IO
Imports LorviLin.ContentRepository.Tombstone.Services
Imports Newtonsoft.Json
Imports LorviLin.Common
Imports LorviLin.Common.Attributes
Imports LorviLin.Common.Authentication
Imports LorviLin.Common.SharePoint.DocumentLibrary
Imports LorviLin.Engine.Config.TabPosition
Imports LorviLin.Engine.Config.LorviLinSpecialCharts
Imports LorviLin.Engine.Config.AccountSettings.LorviLinSpecialCharts
Imports LorviLin.Engine.LibraryV2.LibraryRoots
Imports LorviLin.Engine.Tools.AutoUpdate.WebUpdate
Imports LorviLin.Engine.Tools.MailToolbox

Namespace Config.AccountSettings.Settings

    ''' <summary>
    ''' Classe contenant les paramètres enregistrés et modifiables par l'utilisateur par le biais de l'interface ou par les kickstarts.
    ''' Les paramètres sont persistés dans des fichiers.
    ''' L'endroit ou sont stockés et lus les fichiers de paramètres sont gérés par le fichier de settings de localisation ReadWriteSettingsLocationSettings
    ''' Pour plusieurs fichiers de paramètres persistables peuvent coexister, ils se compléments plutôt qu'il se remplacent. Voir la classe EffectiveSettings qui réalise le cumul.
    ''' ATTENTION : toute propriété ajoutée dans cette classe doit être ajoutée à la classe EffectiveSettings
    ''' </summary>
    <Serializable, SerializedIn("IEffectiveSettings")>
    Public NotInheritable Class PersistableSettings
        Implements IPersistableSettings

        ''' <summary>
        ''' Only From and the private constructor set this field. An instance built by Deserialize
        ''' alone, or by the public constructor, has no file. Calling Save on it ends in the
        ''' logged-error path and writes nothing.
        ''' </summary>
        Private _file As FileInfo


        Public Property AccountFriendlyName As String Implements IPersistableSettings.AccountFriendlyName
        Public Property RepositoryPath As String Implements IPersistableSettings.RepositoryPath
        Public Property CustomizationPathType As PathType? Implements IPersistableSettings.CustomizationPathType
        Public Property LibraryRoots As List(Of LibraryRootSettings) Implements IPersistableSettings.LibraryRoots
        Public Property UpdateCanal As UpdateChannel? Implements IPersistableSettings.UpdateCanal

        Public Property SupportMailAddress As String Implements IPersistableSettings.SupportMailAddress
        Public Property DefaultMailClient As MailClient? Implements IPersistableSettings.DefaultMailClient
        Public Property StatsSendPeriodInDays As Integer? Implements IPersistableSettings.StatsSendPeriodInDays

        Public Property DisableCustomizationLookup As Boolean? Implements IPersistableSettings.DisableCustomizationLookup
        Public Property DeactivateUsageStats As Boolean? Implements IPersistableSettings.DeactivateUsageStats
        Public Property TrackLibraryMetadata As Boolean? Implements IPersistableSettings.TrackLibraryMetadata

        Public Property DeactivateLorviLinRemoteDeactivation As Boolean? Implements IPersistableSettings.DeactivateLorviLinRemoteDeactivation
        Public Property IManageServerName As String Implements IPersistableSettings.IManageServerName

        Public Property ExportResizeRatio As Double? Implements IPersistableSettings.ExportResizeRatio
        Public Property ExportResizeChartHeight As Boolean? Implements IPersistableSettings.ExportResizeChartHeight
        Public Property ExportUndoAutocolor As Boolean? Implements IPersistableSettings.ExportUndoAutocolor
        Public Property ExportRestoreCommentsVisibility As Boolean? Implements IPersistableSettings.ExportRestoreCommentsVisibility
        Public Property ExportCustomRecolor As Boolean? Implements IPersistableSettings.ExportCustomRecolor
        Public Property ExportRecolorSequence As List(Of ImportExcel.Recolor.RecolorAction) Implements IPersistableSettings.ExportRecolorSequence
        Public Property ExportAsPrinted As Boolean? Implements IPersistableSettings.ExportAsPrinted
        Public Property ForceFitToPage As Boolean? Implements IPersistableSettings.ForceFitToPage
        Public Property ExportReplaceDestination As Boolean? Implements IPersistableSettings.ExportReplaceDestination

        Public Property ContentLocation As String Implements IPersistableSettings.ContentLocation
        Public Property DisplayTemplateBackStageView As Boolean? Implements IPersistableSettings.DisplayTemplateBackStageView
        Public Property LorviLinTabPosition As LorviLinTabPosition? Implements IPersistableSettings.LorviLinTabPosition
        Public Property LorviLinAddInTabName As String Implements IPersistableSettings.LorviLinAddInTabName

        Public Property ActivateStatsForAllRibbonClicks As Boolean? Implements IPersistableSettings.ActivateStatsForAllRibbonClicks
        Public Property AutoSmartFormat As Boolean? Implements IPersistableSettings.AutoSmartFormat
        Public Property DisableChartScalingFix As Boolean? Implements IPersistableSettings.DisableChartScalingFix

        Public Property SharePointApp As ActiveDirectoryAppConfigDto Implements IPersistableSettings.SharePointApp
        Public Property PowerBiApp As ActiveDirectoryAppConfigDto Implements IPersistableSettings.PowerBiApp

        Public Property ContentSources As List(Of ContentSource) Implements IPersistableSettings.ContentSources
        Public Property PhonyEmailDomain As String Implements IPersistableSettings.PhonyEmailDomain
        Public Property FeatureToggles As FeatureToggles? Implements IPersistableSettings.FeatureToggles
        Public Property LibrarySuggestionsPath As String Implements IPersistableSettings.LibrarySuggestionsPath
        Public Property LibrarySuggestionsPathType As PathType? Implements IPersistableSettings.LibrarySuggestionsPathType
        Public Property ActivateCloudStorage As Boolean? Implements IPersistableSettings.ActivateCloudStorage
        Public Property DisableDesignIdeasPane As Boolean? Implements IPersistableSettings.DisableDesignIdeasPane
        Public Property DoNotUseLegacyBits As Boolean? Implements IPersistableSettings.DoNotUseLegacyBits

        ''' <summary>
        ''' This property is declared against the ILegacySettings member and not against an
        ''' IPersistableSettings one.
        ''' </summary>
        Public Property PowerBITimeout As Integer? Implements ILegacySettings.PowerBITimeout
        Public Property PowerBIQuality As Single? Implements IPersistableSettings.PowerBIQuality
        Public Property PowerBIExportFitToPage As Boolean? Implements IPersistableSettings.PowerBIExportFitToPage

        Public Property ConsolidateWaterfallPillars As Boolean? Implements IPersistableSettings.ConsolidateWaterfallPillars
        Public Property ConsolidateWaterfallVariations As Boolean? Implements IPersistableSettings.ConsolidateWaterfallVariations

        Public Property AzureAiApp As Config.Settings.AzureAIAppConfig Implements IPersistableSettings.AzureAiApp
        Public Property SpecialChartIntermediaryData As SpecialChartIntermediaryDataOptions? Implements IPersistableSettings.SpecialChartIntermediaryData
        Public Property WaterfallSeriesColors As WaterfallSeriesColorsOptions? Implements IPersistableSettings.WaterfallSeriesColors

#Region "Instanciation"
        Public Sub New() ' Nécessaire pour la sérialisation Json
        End Sub

        ''' <summary>
        ''' From uses this constructor when there is no usable content. It yields an instance whose
        ''' properties are all Nothing but which still knows where to save.
        ''' </summary>
        Private Sub New(ByVal file As FileInfo)
            Me._file = file 'path calculé au runtime
        End Sub

        ''' <summary>
        ''' There are three outcomes. A missing file gives an empty bound instance. A readable file
        ''' gives the deserialized values with _file attached. Any read or parse error is logged and
        ''' gives an empty bound instance, so a later Save replaces that file's content with the
        ''' current values.
        ''' </summary>
        Public Shared Function [From](ByVal file As FileInfo) As PersistableSettings
            Try
                If (Not file.Exists) Then
                    Return New PersistableSettings(file)
                End If

                Dim jsonString As String = System.IO.File.ReadAllText(file.FullName)
                ' When the text is "null" or empty, JsonConvert returns Nothing. Assigning _file
                ' on the next line then throws, and the catch turns that into the empty-instance
                ' result.
                Dim theSettings = Deserialize(jsonString)
                theSettings._file = file 'path calculé au runtime
                Return theSettings
            Catch ex As Exception
                Logging.Log.Error($"Couldn't load settings from {file.FullName}", ex)
                Return New PersistableSettings(file)
            End Try
        End Function

        ''' <summary>
        ''' With Newtonsoft's default handling, JSON members unknown to this class are ignored and
        ''' properties absent from the JSON keep their default of Nothing. Older or newer files
        ''' therefore still load.
        ''' </summary>
        Public Shared Function Deserialize(ByVal json As String) As PersistableSettings
            Return JsonConvert.DeserializeObject(Of PersistableSettings)(json)
        End Function
#End Region

        ''' <summary>
        ''' Every public property is written. Unset ones appear as null under the default null
        ''' handling, and the file's previous content is replaced completely. Failures are logged
        ''' and not reported to the caller.
        ''' </summary>
        Public Sub Save() Implements IPersistableSettings.Save
            Try
                Dim json As String = JsonConvert.SerializeObject(Me)
                ' The Using block closes the file handle even when Write throws, so a failed save
                ' does not leave the file locked.
                Using writer As New StreamWriter(_file.FullName)
                    writer.Write(json)
                End Using
            Catch ex As Exception
                Logging.Log.Error("Error while saving settings", ex)
            End Try
        End Sub

    End Class
End Namespace
