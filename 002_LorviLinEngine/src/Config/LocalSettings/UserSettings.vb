' Keeps per-user preferences in one shared object that is read from and written back to an XML
' file at FileSystem.UserSettingsPath. The first read of Instance runs Load through a Lazy, which
' deserializes the file with XmlSerializer; if reading fails for any reason, it builds a default
' object and writes it out. Nearly every property setter stores its value and then calls Save,
' which serializes the whole object again, so one change rewrites the full file. A shared flag set
' by LoadXml makes Save return early while the serializer fills properties, and under tests
' neither Load nor Save touches disk. The class also implements several feature-specific settings
' interfaces and raises change events for library root visibility and recoloring scope.
Imports System.IO
Imports System.Xml.Serialization
Imports LorviLin.Common.Config
Imports LorviLin.Common.Language
Imports LorviLin.Common.Logging
Imports LorviLin.Common.Attributes
Imports LorviLin.Common.Extensions
Imports LorviLin.Common.Helpers
Imports LorviLin.Engine.ExcelExport.ExcelLinkManager
Imports LorviLin.Engine.ExcelToolbox.Formatting
Imports LorviLin.Engine.ExcelToolbox.Modeling.SmartTrack
Imports LorviLin.Engine.ImportExcel
Imports LorviLin.Engine.LibraryV2.SavedSearches
Imports LorviLin.Engine.LibraryV2.Suggestions
Imports LorviLin.Engine.PowerPoint.AzureOpenAI
Imports LorviLin.Engine.PowerPoint.CrossReferencing.Common
Imports LorviLin.Engine.PowerPoint.ConversionTools.RecoloringTool
Imports LorviLin.Engine.PowerPoint.SlideConverter.MigrationOperations
Imports LorviLin.Engine.PowerPoint.Translator
Imports LorviLin.Engine.PowerPoint.Translator.Settings
Imports LorviLin.Engine.Tools.CustomCollections
Imports LorviLin.Engine.Config.LocalSettings.ContentSources
Imports LorviLin.Engine.LibraryV2.LibraryRoots
Imports LorviLin.Engine.Tools.Licensing
Imports LorviLin.Engine.Excel.Modeling.Clean.Settings
Imports LorviLin.Engine.Word.NumberToWords.Currency
Imports LorviLin.Engine.Word.NumberToWords.Language

Namespace Config.LocalSettings
    ''' <summary>
    ''' The class is serialized as a whole with XmlSerializer, so the file holds its public
    ''' read/write properties. Private fields such as _translatorSettings reach the file only
    ''' through the public properties that wrap them. Features can use this one object through any
    ''' of the implemented interfaces instead of the concrete class.
    ''' </summary>
    <Serializable, SerializedIn("UserSettings")>
    Public Class UserSettings
        Implements IRecoloringSettings, IExcelTocSettings, ISavedSearchesRepository, IExcelLinkManagerSettings, IExcelBordersSettings, IAzureOpenAiSettings, IExcelCleanSettings, IUserSettingsViewSize

#Region "Fields"
        ''' <summary>
        ''' Load runs only on the first read of Instance. Lazy's default mode also makes that first
        ''' call thread-safe, so concurrent first readers get the same object.
        ''' </summary>
        Private Shared ReadOnly LazyInstance As New Lazy(Of UserSettings)(AddressOf Load)
        ''' <summary>
        ''' The serializer calls the public setters, each of which calls Save. While this is True
        ''' those saves are skipped, so loading does not rewrite the file with a half-filled object.
        ''' It is shared because LoadXml is a shared method that creates the object being filled.
        ''' </summary>
        Private Shared _deserializing As Boolean = False
        ''' <summary>
        ''' This field is shared so StaticLogAllFirstChanceExceptions can be read without going
        ''' through Instance. The instance property LogAllFirstChanceExceptions reads and writes
        ''' this same field, so the value comes from whichever object's setter ran last, including
        ''' one being deserialized.
        ''' </summary>
        Private Shared _staticLogAllFirstChanceExceptions As Boolean = False

        ''' <summary>
        ''' Field initializers run in the constructor before the serializer assigns anything, so an
        ''' element missing from the file keeps the default given here. Fields without an
        ''' initializer start as Nothing, False or 0.
        ''' </summary>
        Private _removeRedundantSections As Boolean = False
        Private _autocolor As Boolean = False
        Private _excelStyleName As String
        Private _hideLibraryNotificationMsg As Boolean = False
        Private _hideXlsPptLinkUpdateSuccessMsg As Boolean = False
        Private _hideXlsWordLinkUpdateSuccessMsg As Boolean = False
        Private _hideXlsPptLinkCreationSuccessMsg As Boolean = False
        Private _hideXlsWordLinkCreationSuccessMsg As Boolean = False
        Private _hideSpellCheckingLangSuccessMsg As Boolean = False
        Private _hideFavoriteAddedSuccessMsg As Boolean = False
        Private _excelLinkManagerLastView As ViewType = ViewType.Slides
        Private _smartTrackSizeAndPosition As New PaneSizeAndPosition
        ''' <summary>
        ''' Maps each LicensingOptions value to whether it is active; it starts empty.
        ''' </summary>
        Private _debugFeatures As New SerializableDictionary(Of LicensingOptions, Boolean)
        Private _shapeStylesLivePreview As Boolean = True
        Private _translatorSettings As New TranslatorSettings
        Private _deactivateRibbonEnabling As Boolean = False
        Private _useLocalFilesAsButtonImages As Boolean = False
        Private _slideConverterOptions As New PowerPoint.SlideConverter.SlideConverterOptions()
        Private _excelLinkManagerReplacesUpdateAll As Boolean = False
        Private _getRepositoryPathFromServer As Boolean = True
        Private _getLibrariesFromServer As Boolean = True
        Private _getExportSettingsFromServer As Boolean = True
        Private _getAutoSmartFormatFromServer As Boolean = True
        Private _numberToWordsCurrency As CurrencyType = CurrencyType.Euro
        Private _numberToWordsLanguage As LanguageChoice? = Nothing
        Private _slideCrossReferenceFormat As New CrossReferenceFormat
        Private _sectionCrossReferenceFormat As New CrossReferenceFormat
        Private _forceCefOffScreenDisplayMode As Boolean = False
        Private _displayDynamicLibrariesFromCustomization As Boolean = False

#End Region

        ''' <summary>
        ''' The constructor is private, so outside code gets an object only through Instance or
        ''' LoadXml. Inside the class, Load and CreateAndSaveNewUserSettings use it to build
        ''' defaults.
        ''' </summary>
        Private Sub New()
        End Sub

#Region "PowerPoint RecoloringTool properties"

        ''' <summary>
        ''' Writes the entire object, not just the changed value. Any exception, such as a missing
        ''' folder or a locked file, is logged and swallowed. Callers never see a failed save, and
        ''' the in-memory value stays changed even though the file was not updated.
        ''' </summary>
        Private Sub Save()
            ' Test runs never write the user's file; together with the test check in Load, this
            ' keeps tests off the disk.
            If EnvironmentDetector.IsRunningFromTests Then Return
            If _deserializing Then Return
            Try
                Dim xmlSerializer As New XmlSerializer(GetType(UserSettings))
                ' StreamWriter opened on a path creates the file or overwrites it from the start.
                Using stream As New StreamWriter(FileSystem.UserSettingsPath)
                    xmlSerializer.Serialize(stream, Me)
                End Using
            Catch ex As Exception
                Log.[Error]("Saving User Settings", ex, NameOf(Save))
            End Try
        End Sub

#Region "Repository properties"

        ''' <summary>
        ''' Every caller shares this one object, so a value set anywhere is seen everywhere and
        ''' persisted at once.
        ''' </summary>
        Public Shared ReadOnly Property Instance As UserSettings
            Get
                Return LazyInstance.Value
            End Get
        End Property

        ''' <summary>
        ''' Outside tests, Load reads the file. A FileNotFoundException is logged at info level; any
        ''' other failure, such as malformed XML, is logged as an error. In both cases a default
        ''' object is created and saved, so an unreadable file is replaced by defaults.
        ''' </summary>
        Private Shared Function Load() As UserSettings
            ' Under tests, Load returns plain defaults without reading or writing the file.
            If EnvironmentDetector.IsRunningFromTests Then
                Return New UserSettings()
            End If
            Log.Info("Loading User Settings")
            Try
                Return LoadXml()
            Catch ex As Exception
                ' A missing folder raises DirectoryNotFoundException instead, so that case is
                ' logged as an error even though it is handled the same way.
                If TypeOf ex Is FileNotFoundException Then
                    Log.Info("User Settings file was not found, creating a new one...")
                Else
                    Log.[Error]("Load User Settings failed", ex)
                End If
                ' The save inside CreateAndSaveNewUserSettings can itself fail; that failure is
                ' only logged, and the defaults are still returned.
                Return CreateAndSaveNewUserSettings()
            End Try
        End Function

        ''' <summary>
        ''' LoadXml is public, so it can produce an object separate from Instance; setters on that
        ''' object still write to the same file. The Finally clears the flag whether deserialization
        ''' succeeds or throws. If the flag stayed True, every later Save would silently do nothing.
        ''' Exceptions are not caught here; they reach the caller, which in Load's case turns them
        ''' into defaults.
        ''' </summary>
        Public Shared Function LoadXml() As UserSettings
            _deserializing = True
            Try
                Dim xmlSerializer As New XmlSerializer(GetType(UserSettings))
                ' FileMode.Open fails when the file is absent, raising the FileNotFoundException
                ' that Load treats as the informational case.
                Using stream As New FileStream(FileSystem.UserSettingsPath, FileMode.Open, FileAccess.Read)
                    Return CType(xmlSerializer.Deserialize(stream), UserSettings)
                End Using
            Finally
                _deserializing = False
            End Try
        End Function

        ''' <summary>
        ''' Save runs here with _deserializing already False, so the defaults reach disk unless
        ''' under tests or on a write error.
        ''' </summary>
        Private Shared Function CreateAndSaveNewUserSettings() As UserSettings
            Log.Info("Creating New User Settings")
            Dim settings As New UserSettings()
            settings.Save()
            Return settings
        End Function

        ''' <summary>
        ''' These four server flags, like ShapeStylesLivePreview, the translator properties and
        ''' DeactivateRibbonEnabling, return early when the value is unchanged, so reassigning the
        ''' same value does not rewrite the file. Most other setters save on every assignment.
        ''' </summary>
        Public Property GetRepositoryPathFromServer As Boolean
            Get
                Return _getRepositoryPathFromServer
            End Get
            Set(value As Boolean)
                If value = _getRepositoryPathFromServer Then Return
                _getRepositoryPathFromServer = value
                Save()
            End Set
        End Property

        Public Property GetLibrariesFromServer As Boolean
            Get
                Return _getLibrariesFromServer
            End Get
            Set(value As Boolean)
                If value = _getLibrariesFromServer Then Return
                _getLibrariesFromServer = value
                Save()
            End Set
        End Property

        Public Property GetExportSettingsFromServer As Boolean
            Get
                Return _getExportSettingsFromServer
            End Get
            Set(value As Boolean)
                If value = _getExportSettingsFromServer Then Return
                _getExportSettingsFromServer = value
                Save()
            End Set
        End Property

        Public Property GetAutoSmartFormatFromServer As Boolean
            Get
                Return _getAutoSmartFormatFromServer
            End Get
            Set(value As Boolean)
                If value = _getAutoSmartFormatFromServer Then Return
                _getAutoSmartFormatFromServer = value
                Save()
            End Set
        End Property

        ''' <summary>
        ''' Auto-properties like this one and PowerBITimeout never call Save. A new value reaches
        ''' the file only when some other setter or method saves the whole object later.
        ''' </summary>
        Public Property LocalRepository As String

        Public Property PowerBITimeout As Integer?

#End Region

        ''' <summary>
        ''' There is no equality check here, so assigning the current value still rewrites the file.
        ''' </summary>
        Public Property RemoveRedundantSections As Boolean
            Get
                Return _removeRedundantSections
            End Get
            Set(value As Boolean)
                _removeRedundantSections = value
                Save()
            End Set
        End Property

        Public Property Autocolor As Boolean
            Get
                Return _autocolor
            End Get
            Set(value As Boolean)
                _autocolor = value
                Save()
            End Set
        End Property

        ''' <summary>
        ''' Starts as Nothing until a value is assigned or loaded.
        ''' </summary>
        Public Property ExcelStyleName As String
            Get
                Return _excelStyleName
            End Get
            Set(value As String)
                _excelStyleName = value
                Save()
            End Set
        End Property

        Public Property NumberToWordsCurrency As CurrencyType
            Get
                Return _numberToWordsCurrency
            End Get
            Set(value As CurrencyType)
                _numberToWordsCurrency = value
                Save()
            End Set
        End Property

        ''' <summary>
        ''' The backing field is nullable so "never chosen" can be told apart from a stored choice.
        ''' The first read with no stored value picks French when LangManager.IsInFrench is True and
        ''' English otherwise, caching the result without saving. Save serializes this property
        ''' through the getter, so the next save of any setting writes that resolved language. After
        ''' that it no longer follows the UI language.
        ''' </summary>
        Public Property NumberToWordsLanguage As LanguageChoice
            Get
                If Not _numberToWordsLanguage.HasValue Then _numberToWordsLanguage = If(LangManager.IsInFrench, LanguageChoice.French, LanguageChoice.English)
                Return _numberToWordsLanguage.Value
            End Get
            Set(value As LanguageChoice)
                _numberToWordsLanguage = value
                Save()
            End Set
        End Property

        Public Property HideLibraryNotificationMsg As Boolean
            Get
                Return _hideLibraryNotificationMsg
            End Get
            Set(value As Boolean)
                _hideLibraryNotificationMsg = value
                Save()
            End Set
        End Property

        Public Property HideXlsPptLinkUpdateSuccessMsg As Boolean
            Get
                Return _hideXlsPptLinkUpdateSuccessMsg
            End Get
            Set(value As Boolean)
                _hideXlsPptLinkUpdateSuccessMsg = value
                Save()
            End Set
        End Property

        Public Property HideXlsWordLinkUpdateSuccessMsg As Boolean
            Get
                Return _hideXlsWordLinkUpdateSuccessMsg
            End Get
            Set(value As Boolean)
                _hideXlsWordLinkUpdateSuccessMsg = value
                Save()
            End Set
        End Property

        Public Property HideXlsPptLinkCreationSuccessMsg As Boolean
            Get
                Return _hideXlsPptLinkCreationSuccessMsg
            End Get
            Set(value As Boolean)
                _hideXlsPptLinkCreationSuccessMsg = value
                Save()
            End Set
        End Property

        Public Property HideXlsWordLinkCreationSuccessMsg As Boolean
            Get
                Return _hideXlsWordLinkCreationSuccessMsg
            End Get
            Set(value As Boolean)
                _hideXlsWordLinkCreationSuccessMsg = value
                Save()
            End Set
        End Property

        Public Property HideSpellCheckingLangSuccessMsg As Boolean
            Get
                Return _hideSpellCheckingLangSuccessMsg
            End Get
            Set(value As Boolean)
                _hideSpellCheckingLangSuccessMsg = value
                Save()
            End Set
        End Property

        Public Property HideFavoriteAddedSuccessMsg As Boolean
            Get
                Return _hideFavoriteAddedSuccessMsg
            End Get
            Set(value As Boolean)
                _hideFavoriteAddedSuccessMsg = value
                Save()
            End Set
        End Property

        ''' <summary>
        ''' Defaults to ViewType.Slides and is also reachable through IExcelLinkManagerSettings.
        ''' </summary>
        Public Property ExcelLinkManagerLastView As ViewType Implements IExcelLinkManagerSettings.ExcelLinkManagerLastView
            Get
                Return _excelLinkManagerLastView
            End Get
            Set(value As ViewType)
                _excelLinkManagerLastView = value
                Save()
            End Set
        End Property

        ''' <summary>
        ''' The getter returns the live object. Changing its members in place does not call Save, so
        ''' such edits persist only when something else saves. The same holds for the
        ''' cross-reference formats, slide converter options, advanced export settings and arrange
        ''' pane settings.
        ''' </summary>
        Public Property SmartTrackDockPosition As PaneSizeAndPosition
            Get
                Return _smartTrackSizeAndPosition
            End Get
            Set(value As PaneSizeAndPosition)
                _smartTrackSizeAndPosition = value
                Save()
            End Set
        End Property

        Public Property SlideCrossReferenceFormat As CrossReferenceFormat
            Get
                Return _slideCrossReferenceFormat
            End Get
            Set(value As CrossReferenceFormat)
                _slideCrossReferenceFormat = value
                Save()
            End Set
        End Property

        Public Property SectionCrossReferenceFormat As CrossReferenceFormat
            Get
                Return _sectionCrossReferenceFormat
            End Get
            Set(value As CrossReferenceFormat)
                _sectionCrossReferenceFormat = value
                Save()
            End Set
        End Property

        Public Property ForceCefOffScreenDisplayMode As Boolean
            Get
                Return _forceCefOffScreenDisplayMode
            End Get
            Set(value As Boolean)
                _forceCefOffScreenDisplayMode = value
                Save()
            End Set
        End Property

        Public Property DisplayDynamicLibrariesFromCustomization As Boolean
            Get
                Return _displayDynamicLibrariesFromCustomization
            End Get
            Set(value As Boolean)
                _displayDynamicLibrariesFromCustomization = value
                Save()
            End Set
        End Property

#Region "Debug features"
        ' Feature key => active

        Public Property DebugFeatures As SerializableDictionary(Of LicensingOptions, Boolean)
            Get
                Return _debugFeatures
            End Get
            Set(value As SerializableDictionary(Of LicensingOptions, Boolean))
                ' The check compares references, not contents. Assigning the same dictionary, even
                ' after editing it, returns without saving, so in-place changes need another save
                ' to persist.
                If _debugFeatures Is value Then Return
                _debugFeatures = value
                Save()
            End Set
        End Property
#End Region

#Region "Library root visibilities"

        ''' <summary>
        ''' Normalized expanded path => visible
        ''' </summary>
        <XmlElement>
        Public Property LibraryRootVisibilities As SerializableDictionary(Of String, Boolean) = New SerializableDictionary(Of String, Boolean)

        ''' <summary>
        ''' Handlers receive the StructuredPath as passed to SetLibraryRootVisibility, not the
        ''' normalized string key under which it is stored.
        ''' </summary>
        Public Delegate Sub LibraryRootVisibilitiesChangedEventHandler(path As StructuredPath, visible As Boolean)

        ''' <summary>
        ''' Unlike LibraryRootVisibilities, keys here are stored exactly as passed to
        ''' SetDynamicLibraryVisibility, with no normalization.
        ''' </summary>
        <XmlElement>
        Public Property DynamicLibraryVisibilities As SerializableDictionary(Of String, Boolean) = New SerializableDictionary(Of String, Boolean)

        ''' <summary>
        ''' Drops entries for roots that are no longer in use. Each stored key is turned back into a
        ''' StructuredPath and checked with usedPaths.Contains, so matching follows StructuredPath
        ''' equality. For example, keys A and B with usedPaths holding only A leaves just A. The
        ''' method saves even when nothing was removed and raises no change event.
        ''' </summary>
        Public Sub RemoveOldLibraryRootVisibilities(usedPaths As IList(Of StructuredPath))
            Dim pathsToRemove As List(Of String) = (From path In LibraryRootVisibilities.Keys
                                                    Where Not usedPaths.Contains(path.ToStructuredPath())).ToList()

            ' The keys were copied into a list first because removing from the dictionary while
            ' enumerating its Keys would break the enumeration. The Function lambda only calls
            ' Remove for each key; its Boolean result is discarded.
            pathsToRemove.ForEach(Function(pathToRemove As String) LibraryRootVisibilities.Remove(pathToRemove))
            Save()
        End Sub

        ''' <summary>
        ''' Only hidden entries are touched; visible ones stay as they are. Keys are copied first
        ''' because SetLibraryRootVisibility writes into the same dictionary.
        ''' </summary>
        Public Sub ResetLibraryRootVisibilities()
            Dim pathsToReset As List(Of String) = (From kvp In LibraryRootVisibilities
                                                   Where kvp.Value = False
                                                   Select kvp.Key).ToList()
            For Each path As String In pathsToReset
                ' Each hidden root goes through the full setter, so three hidden roots mean three
                ' saves and three LibraryRootVisibilitiesChanged events.
                SetLibraryRootVisibility(path.ToStructuredPath(), True)
            Next
        End Sub

        ''' <summary>
        ''' The key is the normalized expanded form of the path, so paths that normalize alike share
        ''' one entry. Saving happens before the event is raised, so handlers already see the new
        ''' entry both in memory and on disk.
        ''' </summary>
        Public Sub SetLibraryRootVisibility(path As StructuredPath, visible As Boolean)
            LibraryRootVisibilities(path.GetNormalizedExpandedPath()) = visible
            Save()
            RaiseEvent LibraryRootVisibilitiesChanged(path, visible)
        End Sub

        ''' <summary>
        ''' The suggestions library is always reported hidden, and a root without a path string is
        ''' always visible. Otherwise the method scans every entry, because keys are normalized
        ''' strings rather than StructuredPath objects. Each key is converted and compared with
        ''' Equals. Only an explicit False hides a root. For example, entries {X: True, Y: False}
        ''' give False for Y and True for X or any unlisted path.
        ''' </summary>
        Public Function GetLibraryRootVisibility(libraryRoot As ILibraryRoot) As Boolean
            If libraryRoot.IsSuggestionsLibrary Then Return False
            Dim accesPath As StructuredPath = libraryRoot.Path
            ' The null-conditional means a Nothing Path also lands here instead of throwing.
            If accesPath?.PathAsString Is Nothing Then
                Return True
            End If

            For Each kvp In LibraryRootVisibilities
                Dim path As String = kvp.Key
                Dim visible As Boolean = kvp.Value
                If path.ToStructuredPath().Equals(accesPath) AndAlso visible = False Then
                    Return False
                End If
            Next

            Return True
        End Function

        Public Event LibraryRootVisibilitiesChanged As LibraryRootVisibilitiesChangedEventHandler


#End Region

#Region "Dynamic Libraries visibility management"

        ''' <summary>
        ''' Stores and saves without raising any event, unlike SetLibraryRootVisibility.
        ''' </summary>
        Public Sub SetDynamicLibraryVisibility(path As String, visible As Boolean)
            DynamicLibraryVisibilities(path) = visible
            Save()
        End Sub

        ''' <summary>
        ''' A null path, or one never stored, counts as visible. The lookup uses the exact key
        ''' string.
        ''' </summary>
        Public Function GetDynamicLibraryVisibility(path As String) As Boolean
            If path Is Nothing Then Return True
            Return DynamicLibraryVisibilities.GetValueOrDefault(path, True)
        End Function

        ''' <summary>
        ''' Replacing the dictionary makes every dynamic library visible on the next lookup. No
        ''' event is raised.
        ''' </summary>
        Public Sub ResetDynamicLibraryVisibilities()
            DynamicLibraryVisibilities = New SerializableDictionary(Of String, Boolean)
            Save()
        End Sub

#End Region

        Public Property ShapeStylesLivePreview As Boolean
            Get
                Return _shapeStylesLivePreview
            End Get
            Set(value As Boolean)
                If _shapeStylesLivePreview = value Then Return
                _shapeStylesLivePreview = value
                Save()
            End Set
        End Property

#Region "Translator properties"

        ''' <summary>
        ''' The four translator properties read and write the nested _translatorSettings object.
        ''' That field is not a public property, so these wrappers are what the serializer persists.
        ''' </summary>
        Public Property EnableTranslator As Boolean
            Get
                Return _translatorSettings.EnableTranslator
            End Get
            Set(value As Boolean)
                If _translatorSettings.EnableTranslator = value Then Return
                _translatorSettings.EnableTranslator = value
                Save()
            End Set
        End Property

        Public Property TranslatorKey As String
            Get
                Return _translatorSettings.TranslatorKey
            End Get
            Set(value As String)
                ' VB string = treats Nothing and "" as equal, so switching between those two
                ' values returns early and saves nothing.
                If _translatorSettings.TranslatorKey = value Then Return
                _translatorSettings.TranslatorKey = value
                Save()
            End Set
        End Property

        Public Property TranslatorSourceLanguage As Languages
            Get
                Return _translatorSettings.TranslatorSourceLanguage
            End Get
            Set(value As Languages)
                If _translatorSettings.TranslatorSourceLanguage = value Then Return
                _translatorSettings.TranslatorSourceLanguage = value
                Save()
            End Set
        End Property

        Public Property TranslatorTargetLanguage As Languages
            Get
                Return _translatorSettings.TranslatorTargetLanguage
            End Get
            Set(value As Languages)
                If _translatorSettings.TranslatorTargetLanguage = value Then Return
                _translatorSettings.TranslatorTargetLanguage = value
                Save()
            End Set
        End Property

#End Region

#Region "Technical properties"

        Public Property DeactivateRibbonEnabling As Boolean
            Get
                Return _deactivateRibbonEnabling
            End Get
            Set(value As Boolean)
                If _deactivateRibbonEnabling = value Then Return
                _deactivateRibbonEnabling = value
                Save()
            End Set
        End Property

        ''' <summary>
        ''' This instance wrapper over the shared field lets the value be stored in the file.
        ''' Deserialization assigns the shared field through this setter.
        ''' </summary>
        Public Property LogAllFirstChanceExceptions As Boolean
            Get
                Return _staticLogAllFirstChanceExceptions
            End Get
            Set(value As Boolean)
                _staticLogAllFirstChanceExceptions = value
                Save()
            End Set
        End Property

        ''' <summary>
        ''' A read-only shared view of the same field, available without going through Instance.
        ''' </summary>
        Public Shared ReadOnly Property StaticLogAllFirstChanceExceptions As Boolean
            Get
                Return _staticLogAllFirstChanceExceptions
            End Get
        End Property


        Public Property UseLocalFilesAsButtonImages As Boolean
            Get
                Return _useLocalFilesAsButtonImages
            End Get
            Set(value As Boolean)
                _useLocalFilesAsButtonImages = value
                Save()
            End Set
        End Property


#End Region

#End Region

        Public Property ExcelLinkManagerReplacesUpdateAll As Boolean Implements IExcelLinkManagerSettings.ExcelLinkManagerReplacesUpdateAll
            Get
                Return _excelLinkManagerReplacesUpdateAll
            End Get
            Set(value As Boolean)
                _excelLinkManagerReplacesUpdateAll = value
                Save()
            End Set
        End Property

        ''' <summary>
        ''' The same rule applies to this second group of fields: initializers supply defaults for
        ''' elements absent from the file.
        ''' </summary>
        Private _advancedExportSettings As AdvancedExportSettings = New AdvancedExportSettings(ExportDestination.Powerpoint, New ExportOptions(False, False, True))
        Private _preserveCellsVisibility As Boolean = False
        Private _preserveWidth As Boolean = True
        ''' <summary>
        ''' The view sizes have no initializer, so they read 0 until set or loaded. The
        ''' IUserSettingsViewSize implementations below expose them.
        ''' </summary>
        Private _libraryPptItemViewSize As Integer
        Private _libraryFavoritePptItemViewSize As Integer
        Private _libraryXlsItemViewSize As Integer
        Private _libraryWrdItemViewSize As Integer
        Private _applyLanguageToMaster As Boolean
        ''' <summary>
        ''' Starts as Nothing, so ArrangePaneSettings returns Nothing until a value is assigned or
        ''' loaded.
        ''' </summary>
        Private _arrangePaneSettings As ArrangePaneSettings
        Private _recoloringToolScope As RecoloringToolScope
        Private _excelTocSheetHeadingCellReference As String
        Private _azureOpenAiApiKey As String
        Private _dallEApiKey As String
        Private _selectedAiModel As AiModels = AiModels.ChatGpt35Turbo
        Private _getInputFromSelectionEnabled As Boolean = True
        Private _modelUrl As String
        Private _savedSearches As New SerializableDictionary(Of Guid, SavedSearchDTO)
        Private _applyExcelArithmeticOperationsToAllCells As Boolean = True
        Private _targetEnvironment As TargetEnvironment = TargetEnvironment.Production
        Private _doNotcheckLicenseServer As Boolean
        Private _downloadAccountSettings As Boolean = True
        Private _showTableStylesContextMenu As Boolean = True
        Private _preserveExistingBorders As Boolean = False
        ''' <summary>
        ''' Defaults to 4. ExcelCleanWorksheetBatchSize reads it back through a getter that never
        ''' returns less than 1.
        ''' </summary>
        Private _excelCleanWorksheetBatchSize As Integer = 4

        Public Property AdvancedExportSettings As AdvancedExportSettings
            Get
                Return _advancedExportSettings
            End Get
            Set(value As AdvancedExportSettings)
                _advancedExportSettings = value
                Save()
            End Set
        End Property

        Public Property PreserveCellsVisibility As Boolean
            Get
                Return _preserveCellsVisibility
            End Get
            Set(value As Boolean)
                _preserveCellsVisibility = value
                Save()
            End Set
        End Property

        Public Property PreserveWidth As Boolean
            Get
                Return _preserveWidth
            End Get
            Set(value As Boolean)
                _preserveWidth = value
                Save()
            End Set
        End Property

        Public Property LibraryPptItemViewSize As Integer Implements IUserSettingsViewSize.LibraryPptItemViewSize
            Get
                Return _libraryPptItemViewSize
            End Get
            Set(value As Integer)
                _libraryPptItemViewSize = value
                Save()
            End Set
        End Property

        Public Property LibraryFavoritePptItemViewSize As Integer Implements IUserSettingsViewSize.LibraryFavoritePptItemViewSize
            Get
                Return _libraryFavoritePptItemViewSize
            End Get
            Set(value As Integer)
                _libraryFavoritePptItemViewSize = value
                Save()
            End Set
        End Property

        Public Property LibraryXlsItemViewSize As Integer Implements IUserSettingsViewSize.LibraryXlsItemViewSize
            Get
                Return _libraryXlsItemViewSize
            End Get
            Set(value As Integer)
                _libraryXlsItemViewSize = value
                Save()
            End Set
        End Property

        Public Property LibraryWrdItemViewSize As Integer Implements IUserSettingsViewSize.LibraryWrdItemViewSize
            Get
                Return _libraryWrdItemViewSize
            End Get
            Set(value As Integer)
                _libraryWrdItemViewSize = value
                Save()
            End Set
        End Property

        Public Property ApplyLanguageToMaster As Boolean
            Get
                Return _applyLanguageToMaster
            End Get
            Set(value As Boolean)
                _applyLanguageToMaster = value
                Save()
            End Set
        End Property

        ''' <summary>
        ''' Represents the settings for the Arrange Pane functionality.
        ''' </summary>
        Public Property ArrangePaneSettings As ArrangePaneSettings
            Get
                Return _arrangePaneSettings
            End Get
            Set(value As ArrangePaneSettings)
                _arrangePaneSettings = value
                Save()
            End Set
        End Property

#Region "IRecoloringSettings implementation"

        ''' <summary>
        ''' The event is declared Private, but because it implements IRecoloringSettings.Changed,
        ''' consumers subscribe through the interface.
        ''' </summary>
        Private Event RecoloringSettingsChanged As IRecoloringSettings.ChangedEventHandler Implements IRecoloringSettings.Changed

        Public Property Scope As RecoloringToolScope Implements IRecoloringSettings.Scope
            Get
                Return _recoloringToolScope
            End Get
            Set(value As RecoloringToolScope)
                _recoloringToolScope = value
                ' The event is raised before Save and on every assignment, even when the scope is
                ' unchanged, so handlers run before the file is written. It also fires while the
                ' serializer sets this property during loading, but a freshly created object has
                ' no subscribers then.
                RaiseEvent RecoloringSettingsChanged()
                Save()
            End Set
        End Property

#End Region

#Region "IExcelTocSettings Implementation"

        Public Property SheetHeadingCellReference As String Implements IExcelTocSettings.SheetHeadingCellReference
            Get
                Return _excelTocSheetHeadingCellReference
            End Get
            Set(value As String)
                _excelTocSheetHeadingCellReference = value
                Save()
            End Set
        End Property

#End Region

        Public Property SlideConverterOptions As PowerPoint.SlideConverter.SlideConverterOptions
            Get
                Return _slideConverterOptions
            End Get
            Set(value As PowerPoint.SlideConverter.SlideConverterOptions)
                _slideConverterOptions = value
                Save()
            End Set
        End Property

#Region "AzureOpenAI Properties"
        Public Property AzureOpenAiApiKey As String Implements IAzureOpenAiSettings.AzureOpenAiApiKey
            Get
                Return _azureOpenAiApiKey
            End Get
            Set(value As String)
                _azureOpenAiApiKey = value
                Save()
            End Set
        End Property

        Public Property DallEApiKey As String
            Get
                Return _dallEApiKey
            End Get
            Set(value As String)
                _dallEApiKey = value
                Save()
            End Set
        End Property

        Public Property SelectedAiModel As AiModels Implements IAzureOpenAiSettings.SelectedAiModel
            Get
                Return _selectedAiModel
            End Get
            Set(value As AiModels)
                _selectedAiModel = value
                Save()
            End Set
        End Property

        Public Property ModelUrl As String
            Get
                Return _modelUrl
            End Get
            Set(value As String)
                _modelUrl = value
                Save()
            End Set
        End Property

        Public Property GetInputFromSelectionEnabled As Boolean Implements IAzureOpenAiSettings.GetInputFromSelectionEnabled
            Get
                Return _getInputFromSelectionEnabled
            End Get
            Set(value As Boolean)
                _getInputFromSelectionEnabled = value
                Save()
            End Set
        End Property
#End Region

#Region "ISavedSearchesRepository"

        Public Property SavedSearches As SerializableDictionary(Of Guid, SavedSearchDTO)
            Get
                Return _savedSearches
            End Get
            Set(value As SerializableDictionary(Of Guid, SavedSearchDTO))
                ' As with DebugFeatures, this compares references. Edits made inside the current
                ' dictionary are saved only through the methods below or another save.
                If _savedSearches Is value Then Return
                _savedSearches = value
                Save()
            End Set
        End Property

        Public Function GetAllSavedSearches() As IEnumerable(Of SavedSearch) Implements ISavedSearchesRepository.GetAllSavedSearches
            ' The Select is deferred, so each enumeration reads the dictionary as it is at that
            ' moment. It builds new SavedSearch objects, passing the dictionary key as the id.
            Return SavedSearches.Select(Function(kvp) kvp.Value.ToDomain(kvp.Key))
        End Function

        Public Sub SaveSearch(search As SavedSearch) Implements ISavedSearchesRepository.SaveSearch
            ' Indexer assignment inserts or replaces, so saving an existing id overwrites that
            ' entry.
            _savedSearches(search.Id) = SavedSearchDTO.From(search)
            Save()
        End Sub

        Public Sub UpdateSearch(search As SavedSearch) Implements ISavedSearchesRepository.UpdateSearch
            ' Removing first keeps the following Add from meeting an existing key for the same id.
            _savedSearches.Remove(search.Id)
            _savedSearches.Add(search.Id, SavedSearchDTO.From(search))
            Save()
        End Sub

        Public Sub DeleteSearch(id As Guid) Implements ISavedSearchesRepository.DeleteSearch
            _savedSearches.Remove(id)
            Save()
        End Sub

#End Region


        Public Property ApplyExcelArithmeticOperationsToAllCells As Boolean
            Get
                Return _applyExcelArithmeticOperationsToAllCells
            End Get
            Set(value As Boolean)
                _applyExcelArithmeticOperationsToAllCells = value
                Save()
            End Set
        End Property

        Public Property TargetEnvironment As TargetEnvironment
            Get
                Return _targetEnvironment
            End Get
            Set(value As TargetEnvironment)
                _targetEnvironment = value
                ' EndPoints is also updated while the serializer sets this property during
                ' loading, since only Save is suppressed then. A stored environment therefore
                ' takes effect as soon as the file is read. The Production default alone is never
                ' pushed, because field initializers bypass this setter.
                EndPoints.TargetEnvironment = value
                Save()
            End Set
        End Property

        Public Property DoNotCheckLicenseServer As Boolean
            Get
                Return _doNotcheckLicenseServer
            End Get
            Set(value As Boolean)
                _doNotcheckLicenseServer = value
                Save()
            End Set
        End Property


        Public Property DownloadAccountSettings As Boolean
            Get
                Return _downloadAccountSettings
            End Get
            Set(value As Boolean)
                _downloadAccountSettings = value
                Save()
            End Set
        End Property


        Public Property ShowTableStylesContextMenu As Boolean
            Get
                Return _showTableStylesContextMenu
            End Get
            Set(value As Boolean)
                _showTableStylesContextMenu = value
                Save()
            End Set
        End Property

        Public Property PreserveExistingBorders As Boolean Implements IExcelBordersSettings.PreserveExistingBorders
            Get
                Return _preserveExistingBorders
            End Get
            Set(value As Boolean)
                _preserveExistingBorders = value
                Save()
            End Set
        End Property

#Region "ExcelCleanSettings"

        Public Property ExcelCleanWorksheetBatchSize As Integer Implements IExcelCleanSettings.ExcelCleanWorksheetBatchSize
            Get
                ' The value is clamped at read time: a stored 0 or -5 still yields 1. The
                ' serializer reads through this getter, so the next save writes the clamped value;
                ' a stored 0 becomes 1 in the file.
                Return Math.Max(_excelCleanWorksheetBatchSize, 1)
            End Get
            Set(Value As Integer)
                ' The value is stored as given; only the getter applies the lower bound.
                _excelCleanWorksheetBatchSize = Value
                Save()
            End Set
        End Property

#End Region

    End Class
End Namespace
