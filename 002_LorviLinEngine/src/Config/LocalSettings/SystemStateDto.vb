' Declares plain serializable holders for persisted state: arrange-pane options saved in the user
' settings, a system-state record saved field by field, and an immutable summary of what changed
' since the last load. There is no logic beyond property initializers and constructors. Callers
' read and write these properties directly and rely on the serializer named in each SerializedIn
' attribute to persist them.
Imports System.Collections.ObjectModel
Imports LorviLin.Common.Attributes
Imports LorviLin.Engine.Activation
Imports LorviLin.Engine.Tools.Licensing.WebRequests

Namespace Config.LocalSettings

  ''' <summary>
  ''' Because this is a structure, assigning it copies both values. Changing a copy does not affect
  ''' the stored settings until the copy is assigned back.
  ''' </summary>
  <Serializable()>
  <SerializedIn("UserSettings", Method.AutomaticSerialization)>
  Public Structure ArrangePaneSettings

    Public Property AlignShapeTopLeft As Boolean
    Public Property MarginMode As PowerpointToolbox.ShapeManipulation.ShapeOrganizer.Model.ArrangeMarginModes

    Public Sub New(alignShapeTopLeft As Boolean, marginMode As PowerpointToolbox.ShapeManipulation.ShapeOrganizer.Model.ArrangeMarginModes)
      Me.AlignShapeTopLeft = alignShapeTopLeft
      Me.MarginMode = marginMode

    End Sub

  End Structure

  ''' <summary>
  ''' Unlike the structure above, this class is marked for field-by-field serialization under
  ''' SystemState. Properties without initializers start at their type defaults: False, Nothing, or
  ''' the minimum Date.
  ''' </summary>
  <Serializable()>
  <SerializedIn("SystemState", Method.FieldByField)>
  Public Class SystemStateDto

    Public Property CleanPendingUpdateFolderIsOngoing As Boolean
    Public Property DateOfLastLicenseWarning As Date
    Public Property DefaultPptTemplateIsFromLorviLin As Boolean
    Public Property LastCheckForBinaryUpdates As Date
    Public Property LastLoadedCustomizationVersion As Date
    Public Property LastLoadedLorvilinVersion As String
    ''' <summary>
    ''' Nullable, so it can hold True, False, or no value at all.
    ''' </summary>
    Public Property SystemIsCompatibleWithShapeStylesLivePreview As System.Nullable(Of Boolean)
    Public Property UserCheckState As UserDeactivationState

    Public Property HasWelcomeOnboardingYetToBeShown As Boolean
    Public Property HasOnboardingYetToBeShownInPowerPoint As Boolean
    Public Property HasOnboardingYetToBeShownInExcel As Boolean
    Public Property HasOnboardingYetToBeShownInWord As Boolean
    Public Property HaveNewIconsYetToBePresented As Boolean
    Public Property HasLinkEvolutionYetToBePresented As Boolean

    ''' <summary>
    ''' Unlike the other YetToBe flags, this one starts as True, so a new instance reports this
    ''' presentation as still pending.
    ''' </summary>
    Public Property HasTemplatesAndStylesYetToBePresented As Boolean = True

    Public Property DefaultLibraryIsOutdated As Boolean

    ''' <summary>
    ''' This property has no initializer, so it is Nothing until assigned. Readers must check it
    ''' before indexing.
    ''' </summary>
    Public Property LastUsedDynamicLibraryFormat As Dictionary(Of String, String)

    ''' <summary>
    ''' This starts as an empty read-only collection rather than Nothing, so it can be enumerated
    ''' safely. To change its contents, assign a new collection.
    ''' </summary>
    Public Property AlreadyShownAssistantWindows As ReadOnlyCollection(Of FeatureTimestamp) = New ReadOnlyCollection(Of FeatureTimestamp)(New FeatureTimestamp() {})

    ' Corporate Styles
    Public Property PendingPowerPointTemplatesChanges As Boolean
    Public Property PendingPowerPointDefaultTemplateChange As Boolean
    Public Property PendingPowerPointTemplatesOrderChange As Boolean
    Public Property PendingPowerPointTableStylesChanges As Boolean
    Public Property PendingExcelThemesChanges As Boolean
    Public Property PendingWordTemplatesChanges As Boolean


    ''' <summary>
    ''' This starts at a fixed past date instead of the Date default.
    ''' </summary>
    Public Property DateOfLorviLinFirstLoad As Date = New Date(2009, 1, 1)

    Public Property ExcelTableStylesImportedInPowerPoint As Boolean

    'Table Styles
    Public Property HasTableStylesYetToBePresented As Boolean = True
    Public Property UserHasAlreadySeenTableStylesContextMenu As Boolean

    Public Property LastUsedDate As Date?

    Public Property LastOpenFolderToAddPdfDuringFinalization As String

    ''' <summary>
    ''' These nullable dates are Nothing until a value is stored. That lets callers tell "never"
    ''' apart from a real date.
    ''' </summary>
    Public Property LastActivationRequestSent As Date?
    Public Property LastLibraryAccessRequestSent As Date?
    Public Property IsPreviewMode As Boolean
    Public Property HighlightTextLinksInWordHasBeenForced As Boolean
    Public Property PowerBiLanguage As String
    Public Property LocalUpdateLorviLinPlusThumbprint As String
  End Class

  ''' <summary>
  ''' Immutable result of comparing the current state with the last load. Every property is
  ''' read-only and is set once by the constructor. CustomizationHasChangedSinceLastLoad is
  ''' nullable, so it can carry a third "undetermined" state.
  ''' </summary>
  Public Class SystemStateComparedToLastLoad

    Public ReadOnly Property LorviLinVersionHasChangedSinceLastLoad As Boolean
    Public ReadOnly Property CustomizationHasChangedSinceLastLoad As System.Nullable(Of Boolean)
    Public ReadOnly Property IsLorviLinFirstLoad As Boolean
    Public ReadOnly Property LorviLinRibbonIconsHaveChangedSinceLastLoad As Boolean

    Public ReadOnly Property LorvilinLinkHasEvolvedSinceLastLoad As Boolean

    Public Sub New(lorviLinVersionHasChangedSinceLastLoad As Boolean, customizationHasChangedSinceLastLoad As System.Nullable(Of Boolean), isLorviLinFirstLoad As Boolean, lorviLinRibbonIconsHaveChangedSinceLastLoad As Boolean, lorvilinLinkHasEvolvedSinceLastLoad As Boolean)
      ' The read-only auto-properties have no setters, so their backing fields are assigned here.
      ' This constructor is the only place they can be set.
      _LorviLinVersionHasChangedSinceLastLoad = lorviLinVersionHasChangedSinceLastLoad
      _CustomizationHasChangedSinceLastLoad = customizationHasChangedSinceLastLoad
      _IsLorviLinFirstLoad = isLorviLinFirstLoad
      _LorviLinRibbonIconsHaveChangedSinceLastLoad = lorviLinRibbonIconsHaveChangedSinceLastLoad
      _LorvilinLinkHasEvolvedSinceLastLoad = lorvilinLinkHasEvolvedSinceLastLoad
    End Sub

  End Class
End Namespace
