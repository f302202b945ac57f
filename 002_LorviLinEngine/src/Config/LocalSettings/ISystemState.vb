Imports LorviLin.Engine.Activation
Imports LorviLin.Engine.Tools.Licensing.WebRequests

Namespace Config.LocalSettings
    ''' <summary>
    ''' State kept on the local machine between loads, separate from the account settings.
    ''' </summary>
    Public Interface ISystemState

        Property CleanPendingUpdateFolderIsOngoing As Boolean

        ''' <summary>
        ''' Nullable, so Nothing is a third state beside True and False. It is read-only, so the
        ''' implementation decides it.
        ''' </summary>
        ReadOnly Property CustomizationHasChangedSinceLastLoad As Boolean?

        Property DateOfLastLicenseWarning As Date

        Property DefaultPptTemplateIsFromLorviLin As Boolean

        ''' <summary>
        ''' Read-only, unlike most members here, so callers cannot set it.
        ''' </summary>
        ReadOnly Property IsLorviLinFirstLoad As Boolean

        Property LastCheckForBinaryUpdates As Date

        ''' <summary>
        ''' Held as a Date, while the version below is a String.
        ''' </summary>
        Property LastLoadedCustomizationVersion As Date

        Property LastLoadedLorvilinVersion As String

        ''' <summary>
        ''' Nullable, so Nothing is a state distinct from False.
        ''' </summary>
        Property SystemIsCompatibleWithShapeStylesLivePreview As Boolean?

        ''' <summary>
        ''' Read-only and derived by the implementation, not set by callers.
        ''' </summary>
        ReadOnly Property LorviLinVersionHasChangedSinceLastLoad As Boolean

        Property UserCheckState As UserDeactivationState

        Property HasWelcomeOnboardingYetToBeShown As Boolean

        Property HasOnboardingYetToBeShownInPowerPoint As Boolean

        Property HasOnboardingYetToBeShownInExcel As Boolean

        Property HasOnboardingYetToBeShownInWord As Boolean

        Property HaveNewIconsYetToBePresented As Boolean

        Property HasLinkEvolutionYetToBePresented As Boolean

        Property HasTemplatesAndStylesYetToBePresented As Boolean

        Property HasTableStylesYetToBePresented As Boolean

        ' update system
        Property DefaultLibraryIsOutdated As Boolean

        ' used to display dynamic library
        Property LastUsedDynamicLibraryFormat As Dictionary(Of String, String)

        'PowerpointEngine ApplicationEvents_NewPresentation will raise a warning
        ' if pending changes in templates
        Property PendingPowerPointTemplatesChanges As Boolean
        ''' <summary>
        ''' Each kind of pending change has its own flag, so clearing one leaves the others as they
        ''' are.
        ''' </summary>
        Property PendingPowerPointTableStylesChanges As Boolean
        Property HasPendingPowerPointDefaultTemplateChanges As Boolean
        Property HasPendingPowerPointTemplatesOrderChanges As Boolean
        Property PendingExcelThemesChanges As Boolean

        ''' <summary>
        ''' Flag indicating that there are pending customization changes in the incoming package
        ''' </summary>
        Property PendingWordTemplatesChanges As Boolean

        ''' <summary>
        ''' A ReadOnlyCollection cannot be added to, so record a new window by assigning a whole new
        ''' collection.
        ''' </summary>
        Property AlreadyShownAssistantWindows As Collections.ObjectModel.ReadOnlyCollection(Of FeatureTimestamp)

        ''' <summary>
        ''' DateTime and Date are the same type in Visual Basic.
        ''' </summary>
        Property DateOfLorviLinFirstLoad As DateTime

        Property ExcelTableStylesImportedInPowerPoint As Boolean

        Property UserHasAlreadySeenTableStylesContextMenu As Boolean
        ''' <summary>
        ''' Nullable, unlike DateOfLastLicenseWarning and the other Date members.
        ''' </summary>
        Property LastUsedDate As Date?

        Property LastOpenFolderToAddPdfDuringFinalization As String

        ''' <summary>
        ''' Date of last activation request (contact) sent to the LorviLin server
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Property LastActivationRequestSent As Date?

        ''' <summary>
        ''' Date of last library access request (contact) sent to the LorviLin server
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Property LastLibraryAccessRequestSent As Date?

        ''' <summary>
        ''' [Preview client only] 
        ''' Returns True if LorviLin Now is used as the preview client
        ''' </summary>
        Property IsPreviewMode As Boolean

        Property HighlightTextLinksInWordHasBeenForced As Boolean

        ' power bi
        Property PowerBiLanguage As String

        ''' <summary>
        ''' Thumbprint of the current LorviLinPlus installed before an LorviLinPlus update
        ''' </summary>
        Property LocalUpdateLorviLinPlusThumbprint As String

        ''' <summary>
        ''' Try to delete SystemState.ini
        ''' Don't throw exception if an error occured
        ''' </summary>
        Sub TryDeleteSystemStateFile()

        ''' <summary>
        ''' Stores one format per service name, which GetLastUsedFormat reads back.
        ''' </summary>
        Sub UpdateLastUsedFormat(serviceName As String, formatName As String)
        Function GetLastUsedFormat(serviceName As String) As String

    End Interface
End Namespace
