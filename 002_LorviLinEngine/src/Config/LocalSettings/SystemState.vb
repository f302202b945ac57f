' Keeps per-user state in SystemState.json behind a lazily built, process-wide singleton. Build
' creates a file watcher, loads the DTO (JSON first, the legacy XML settings second, otherwise a
' fresh one), compares the running add-in version and installed customization with those stored
' last time, saves, and only then starts reloading on outside edits of the file. Every public
' property reads or writes the one _dto, and writes go through SetAndSave, which finds the DTO
' property by name through reflection and persists the whole DTO unless a simple value is
' unchanged. Save mutes the watcher during its own write so it does not reload what it just wrote.
' Under tests Build reads, watches and writes no file, and every comparison flag is False.
Imports System.Collections.ObjectModel
Imports System.IO
Imports System.Reflection
Imports System.Xml.Serialization
Imports Newtonsoft.Json
Imports Ninject
Imports LorviLin.Common.Config
Imports LorviLin.Common.Extensions
Imports LorviLin.Common.Logging
Imports LorviLin.Engine.Activation
Imports LorviLin.Engine.Config.UpdateSystem
Imports LorviLin.Engine.Tools
Imports LorviLin.Engine.Tools.Licensing.WebRequests

Namespace Config.LocalSettings
    Public Class SystemState
        Implements ISystemState

        ''' <summary>
        ''' Also used as the watcher's filter, so only changes to this one file in the user folder
        ''' raise Reload.
        ''' </summary>
        Private Const FileName = "SystemState.json"

        ''' <summary>
        ''' Evaluated once, when the type initializes; FullPath joins it with FileName on each
        ''' access.
        ''' </summary>
        Private Shared ReadOnly Property DirectoryPath As String = FileSystem.LorviLinUserFolder.FullName
        ''' <summary>
        ''' Shared because Save toggles it. It stays Nothing under tests, which is why Save,
        ''' CreateFileSystemWatcherBeforeLoad and AddReloadHandler each return before touching it
        ''' there.
        ''' </summary>
        Private Shared _fileSystemWatcher As FileSystemWatcher
        Private Shared ReadOnly Property FullPath As String
            Get
                Return Path.Combine(DirectoryPath, FileName)
            End Get
        End Property
        ''' <summary>
        ''' Lazy in its default mode runs Build at most once even with concurrent callers. If Build
        ''' throws, later reads of Instance rethrow that same exception instead of retrying.
        ''' </summary>
        Private Shared ReadOnly LazyInstance As New Lazy(Of ISystemState)(AddressOf Build)

        ''' <summary>
        ''' The order matters. The watcher must exist before InitAfterLoad, because its setters
        ''' reach Save, which dereferences the watcher. The Changed handler is attached and events
        ''' are enabled only at the end, so the startup saves cannot trigger a Reload; until then
        ''' Save restores EnableRaisingEvents to its initial False.
        ''' </summary>
        Private Shared Function Build() As ISystemState

            CreateFileSystemWatcherBeforeLoad()

            Dim system As New SystemState(Load())

            system.InitAfterLoad()

            ' Runs even when InitAfterLoad changed nothing. A state that came from the legacy XML
            ' or was newly created is therefore written as SystemState.json at startup, and the
            ' next start takes the JSON path.
            system.Save()

            system.AddReloadHandler()

            Return system
        End Function

        ''' <summary>
        ''' Replaced wholesale by Reload, so code must read it through this field each time rather
        ''' than keep an earlier reference.
        ''' </summary>
        Private _dto As SystemStateDto
        ''' <summary>
        ''' Shared and True while LoadJson or LoadXml runs, including a Reload on the watcher's
        ''' thread. During that window SetAndSave only assigns the DTO property and skips Save.
        ''' </summary>
        Private Shared _deserializing As Boolean
        ''' <summary>
        ''' Computed once in InitAfterLoad. The three comparison properties read it directly, so
        ''' they are usable only after Build has finished.
        ''' </summary>
        Private _systemStateComparedToLastLoad As SystemStateComparedToLastLoad

        Public Shared ReadOnly Property Instance() As ISystemState
            Get
                Return LazyInstance.Value
            End Get
        End Property

        Private Const LogPrefix = "SystemState"

        Private Shared Function Load() As SystemStateDto
            If EnvironmentDetector.IsRunningFromTests Then
                Return New SystemStateDto()
            End If

            Info("Loading System State")

            Return DeserializeSystemState()
        End Function

        ''' <summary>
        ''' Runs on the watcher's event thread when something else writes the file. Any failure,
        ''' such as an empty file, unreadable JSON or a null DTO, keeps the previous _dto and only
        ''' logs.
        ''' </summary>
        Private Sub Reload(sender As Object, e As FileSystemEventArgs)
            Try
                _dto = LoadJson()
                Info($"Reloaded {FileName}")
            Catch
                [Error]($"Failed to reload {FileName}")
            End Try
        End Sub

        ''' <summary>
        ''' Removes only the file. The in-memory _dto is untouched, so the next Save caused by any
        ''' changed setter writes the file again.
        ''' </summary>
        Public Sub TryDeleteSystemStateFile() Implements ISystemState.TryDeleteSystemStateFile
            Dim systemStateFile = New FileInfo(FullPath)
            systemStateFile.TrySaferDelete()
        End Sub

        ''' <summary>
        ''' JSON wins over the legacy XML. If SystemState.json exists but fails to load, the
        ''' exception is caught and a fresh DTO is returned without trying the XML. A fresh DTO is
        ''' also returned when neither file exists.
        ''' </summary>
        Private Shared Function DeserializeSystemState() As SystemStateDto
            Try
                ' SystemState.json = Firstly Look At New System
                If File.Exists(FullPath) Then
                    Return LoadJson()
                End If

                If File.Exists(FileSystem.UserSettingsPath) Then
                    Return LoadXml()
                End If
            Catch ex As Exception
                [Error]("Load System State failed", ex)
            End Try

            Info("Creating New System State")
            Return New SystemStateDto()
        End Function

        ''' <summary>
        ''' Throws rather than returning Nothing for empty content or a null result, so that each
        ''' caller treats it as a failure. DeserializeSystemState then falls back to a fresh DTO,
        ''' while Reload keeps the current one. Finally clears the flag even when an exception
        ''' escapes.
        ''' </summary>
        Private Shared Function LoadJson() As SystemStateDto
            Try
                _deserializing = True

                Dim content = File.ReadAllText(FullPath)
                If String.IsNullOrWhiteSpace(content) Then
                    Throw New Exception($"{LogPrefix} Json file exists but is empty")
                End If

                Dim dto = JsonConvert.DeserializeObject(Of SystemStateDto)(content)
                If dto Is Nothing Then
                    ' We can't distinguish a failure from a System state that does not exist ( #2970 )
                    Throw New NullReferenceException("Shouldn't be null")
                End If
                Return dto

            Finally
                _deserializing = False
            End Try
        End Function

        Private Shared Function LoadXml() As SystemStateDto
            _deserializing = True

            Try
                ' The legacy file's root element is "UserSettings", so an explicit root attribute
                ' replaces the DTO's default root name. XmlSerializer skips elements the DTO does
                ' not declare by default.
                Dim serializer = New XmlSerializer(GetType(SystemStateDto), New XmlRootAttribute("UserSettings"))

                ' Opened read-only and closed on return; the legacy file itself is left in place.
                Using settingsFileStream = New FileStream(FileSystem.UserSettingsPath, FileMode.Open, FileAccess.Read)
                    Return DirectCast(serializer.Deserialize(settingsFileStream), SystemStateDto)
                End Using
            Finally
                _deserializing = False
            End Try

        End Function

        Private Sub Save()
            If EnvironmentDetector.IsRunningFromTests Then
                Return
            End If
            ' Remembers the current setting so the Finally block can put it back exactly, whatever
            ' it was.
            Dim previous = _fileSystemWatcher.EnableRaisingEvents
            _fileSystemWatcher.EnableRaisingEvents = False

            Try
                ' The whole DTO is serialized each time, so changing a single flag rewrites every
                ' field in the file.
                Dim content = JsonConvert.SerializeObject(_dto)
                If String.IsNullOrWhiteSpace(content) Then
                    Throw New Exception($"The serialization of {LogPrefix} returned an empty string")
                End If

                File.WriteAllText(FullPath, content)
                Info($"Saved {FileName}")
            Catch ex As Exception
                ' A failed write is only logged and the new value stays in memory, so memory and
                ' disk may differ until a later Save succeeds.
                [Error]("Could not save system state", ex)
            Finally
                ' Restoring the previous value instead of True keeps the watcher silent during
                ' startup, before AddReloadHandler turns it on.
                _fileSystemWatcher.EnableRaisingEvents = previous
            End Try
        End Sub

        Public Sub UpdateLastUsedFormat(serviceName As String, formatName As String) Implements ISystemState.UpdateLastUsedFormat

            Dim lastFormat = GetLastUsedFormat(serviceName)
            ' VB's string = treats Nothing and "" as equal. Storing "" for a service that has no
            ' entry is therefore a no-op, just like storing the value it already has.
            If formatName = lastFormat Then
                ' No change
                Return
            End If


            ' Created directly on the DTO without a save; the Save below covers it.
            If _dto.LastUsedDynamicLibraryFormat Is Nothing Then
                _dto.LastUsedDynamicLibraryFormat = New Dictionary(Of String, String)()
            End If

            ' Writes into the dictionary returned by the getter, which bypasses SetAndSave. The
            ' explicit Save that follows is what persists the change.
            LastUsedDynamicLibraryFormat(serviceName) = formatName
            Save()
        End Sub

        ''' <summary>
        ''' Returns Nothing when the dictionary has never been created or the service has no entry.
        ''' </summary>
        Public Function GetLastUsedFormat(serviceName As String) As String Implements ISystemState.GetLastUsedFormat
            Return LastUsedDynamicLibraryFormat?.GetValueOrDefault(serviceName, Nothing)
        End Function

        Private Shared Sub CreateFileSystemWatcherBeforeLoad()
            If EnvironmentDetector.IsRunningFromTests Then
                Return
            End If
            ' Watches only FileName in the user folder. Events stay disabled until
            ' AddReloadHandler enables them.
            _fileSystemWatcher = New FileSystemWatcher(DirectoryPath, FileName)

        End Sub

        Private Sub AddReloadHandler()
            If EnvironmentDetector.IsRunningFromTests Then
                Return
            End If

            ' Reload is an instance method, so the handler is bound to this singleton and replaces
            ' its _dto.
            AddHandler _fileSystemWatcher.Changed, AddressOf Reload
            _fileSystemWatcher.EnableRaisingEvents = True
        End Sub

        Private Sub InitAfterLoad()
            If EnvironmentDetector.IsRunningFromTests Then
                ' Under tests no Ninject lookup or version read happens; every flag is False and
                ' nothing is persisted.
                _systemStateComparedToLastLoad = New SystemStateComparedToLastLoad(
                    lorviLinVersionHasChangedSinceLastLoad:=False,
                    customizationHasChangedSinceLastLoad:=False,
                    isLorviLinFirstLoad:=False,
                    lorviLinRibbonIconsHaveChangedSinceLastLoad:=False,
                    lorvilinLinkHasEvolvedSinceLastLoad:=False
                )
                Return
            End If

            ' The installed customization's ExportDate serves as its version. When none is
            ' installed the stored date is kept and the comparison below yields Nothing.
            Dim installedUpDate = NinjectHelpers.NinjectKernel.Get(Of ICustomizationRetrievalService)().GetInstalledUpdate()
            ' Must be read before the next line overwrites the stored value, or the comparison
            ' would always see two equal dates.
            Dim previousLoadedCustomizationVersion = LastLoadedCustomizationVersion
            If installedUpDate IsNot Nothing Then
                LastLoadedCustomizationVersion = installedUpDate.ExportDate
            End If

            Dim customizationHasChanged = GetCustomizationHasChanged(installedUpDate, previousLoadedCustomizationVersion)

            ' Same read-before-overwrite order as above. The previous add-in version feeds every
            ' comparison flag.
            Dim previousLoadedLorviLinVersion = LastLoadedLorvilinVersion
            LastLoadedLorvilinVersion = CommonTools.GetCurrentAddinDllVersion()

            _systemStateComparedToLastLoad = CreateSystemStateComparedToLastLoad(
                LastLoadedLorvilinVersion,
                previousLoadedLorviLinVersion,
                customizationHasChanged)

            ' These presentation flags are only ever set to True here. This class never clears
            ' them, so they persist across loads until someone else sets them False.
            If _systemStateComparedToLastLoad.LorviLinRibbonIconsHaveChangedSinceLastLoad Then
                HaveNewIconsYetToBePresented = True
            End If

            If _systemStateComparedToLastLoad.LorvilinLinkHasEvolvedSinceLastLoad Then
                HasLinkEvolutionYetToBePresented = True
            End If

            ' First load marks every onboarding as pending and records the first-load time. Each
            ' setter saves on its own.
            If _systemStateComparedToLastLoad.IsLorviLinFirstLoad Then
                HasWelcomeOnboardingYetToBeShown = True
                HasOnboardingYetToBeShownInExcel = True
                HasOnboardingYetToBeShownInPowerPoint = True
                HasOnboardingYetToBeShownInWord = True
                DateOfLorviLinFirstLoad = Date.Now
            End If

            ' Reads the comparison computed just above, so it reflects the current load. A first
            ' load normally also counts as a version change.
            If _systemStateComparedToLastLoad.IsLorviLinFirstLoad OrElse LorviLinVersionHasChangedSinceLastLoad Then

                DefaultLibraryIsOutdated = True
            End If
        End Sub


        ''' <summary>
        ''' Returns a three-state result: Nothing means no customization is installed, otherwise it
        ''' reports whether the ExportDate differs from the stored one.
        ''' </summary>
        Private Shared Function GetCustomizationHasChanged(installedUpDate As Customization, previousLoadedCustomizationVersion As Date) As Boolean?

            If installedUpDate Is Nothing Then
                Return Nothing
            End If

            Dim Current = installedUpDate.ExportDate

            Return Current <> previousLoadedCustomizationVersion
        End Function

        Private Shared Function CreateSystemStateComparedToLastLoad(currentLorvilinVersion As String, previousLorviLinVersion As String, customizationHasChanged As Boolean?) As SystemStateComparedToLastLoad


            ' A first load is detected only from the absence of a stored add-in version, whether
            ' Nothing or "".
            Dim isFirstLoad = String.IsNullOrEmpty(previousLorviLinVersion)

            ' VB compares Nothing as "", so on a first load this is True whenever the current
            ' version is non-empty.
            Dim lorviLinVersionHasChangedSinceLastLoad = currentLorvilinVersion <> previousLorviLinVersion

            Dim uiChanged = HaveRibbonIconsChanged(currentLorvilinVersion, previousLorviLinVersion)

            Dim lorvilinHasEvolved = HasLinkEvolved(currentLorvilinVersion, previousLorviLinVersion)

            Return New SystemStateComparedToLastLoad(
                lorviLinVersionHasChangedSinceLastLoad:=lorviLinVersionHasChangedSinceLastLoad,
                customizationHasChangedSinceLastLoad:=customizationHasChanged,
                isLorviLinFirstLoad:=isFirstLoad,
                lorviLinRibbonIconsHaveChangedSinceLastLoad:=uiChanged,
                lorvilinLinkHasEvolvedSinceLastLoad:=lorvilinHasEvolved)
        End Function

        Private Shared Function HaveRibbonIconsChanged(currentLorviLinVersionAsString As String, lastLorviLinVersionAsString As String) As Boolean
            If String.IsNullOrEmpty(lastLorviLinVersionAsString) Then
                ' If lastLorviLinVersion is Null then we come from an old version of lorvilin ( < 5.7 ), for which the ribbon icons did not change recently
                Return False
            End If

            ' Version.Parse needs at least major.minor. A stored or current string it rejects
            ' throws out of InitAfterLoad and therefore out of Build.
            Dim currentLorviLinVersion = Version.Parse(currentLorviLinVersionAsString)
            Dim lastLorviLinVersion = Version.Parse(lastLorviLinVersionAsString)

            Dim versionMinForUiChange = Version.Parse("6.4")

            Return (currentLorviLinVersion >= versionMinForUiChange _
                AndAlso lastLorviLinVersion < versionMinForUiChange)
        End Function

        Private Shared Function HasLinkEvolved(currentLorviLinVersionAsString As String, lastLorviLinVersionAsString As String) As Boolean
            If String.IsNullOrEmpty(lastLorviLinVersionAsString) Then
                ' If lastLorviLinVersion is Null then we come from an old version of lorvilin ( < 6.5.1 ), for which link rendering was specific between PowerPoint and Excel / Word
                Return False
            End If

            Dim currentLorviLinVersion = Version.Parse(currentLorviLinVersionAsString)
            Dim lastLorviLinVersion = Version.Parse(lastLorviLinVersionAsString)

            Dim versionMinForLinkEvolution = Version.Parse("6.6.1")

            Return (currentLorviLinVersion >= versionMinForLinkEvolution _
                AndAlso lastLorviLinVersion < versionMinForLinkEvolution)
        End Function


        ''' <summary>
        ''' Private, so Build is the only place instances are made and Instance is the only way in.
        ''' </summary>
        Private Sub New(dto As SystemStateDto)
            _dto = dto
        End Sub

        Public ReadOnly Property LorviLinVersionHasChangedSinceLastLoad As Boolean Implements ISystemState.LorviLinVersionHasChangedSinceLastLoad
            Get
                Return _systemStateComparedToLastLoad.LorviLinVersionHasChangedSinceLastLoad
            End Get
        End Property

        Public ReadOnly Property CustomizationHasChangedSinceLastLoad As Boolean? Implements ISystemState.CustomizationHasChangedSinceLastLoad
            Get
                Return _systemStateComparedToLastLoad.CustomizationHasChangedSinceLastLoad
            End Get
        End Property

        Public ReadOnly Property IsLorviLinFirstLoad As Boolean Implements ISystemState.IsLorviLinFirstLoad
            Get
                Return _systemStateComparedToLastLoad.IsLorviLinFirstLoad
            End Get
        End Property

        Private Shared Sub Info(ByVal message As String)
            Log.Info($"{LogPrefix} {message}")
        End Sub

        Private Shared Sub [Error](ByVal message As String, Optional ByVal ex As Exception = Nothing)
            Log.Error($"{LogPrefix} {message}", ex)
        End Sub

        ''' <summary>
        ''' Like every setter below, this passes the property name to SetAndSave, which needs a
        ''' SystemStateDto property with exactly that name.
        ''' </summary>
        Public Property LastLoadedLorvilinVersion As String Implements ISystemState.LastLoadedLorvilinVersion
            Get
                Return _dto.LastLoadedLorvilinVersion
            End Get
            Set
                SetAndSave(NameOf(LastLoadedLorvilinVersion), Value)
            End Set
        End Property

        Public Property LastLoadedCustomizationVersion As Date Implements ISystemState.LastLoadedCustomizationVersion
            Get
                Return _dto.LastLoadedCustomizationVersion
            End Get
            Set
                SetAndSave(NameOf(LastLoadedCustomizationVersion), Value)
            End Set
        End Property

        Public Property LastCheckForBinaryUpdates As Date Implements ISystemState.LastCheckForBinaryUpdates
            Get
                Return _dto.LastCheckForBinaryUpdates
            End Get
            Set
                SetAndSave(NameOf(LastCheckForBinaryUpdates), Value)
            End Set
        End Property

        Public Property DateOfLastLicenseWarning As Date Implements ISystemState.DateOfLastLicenseWarning
            Get
                Return _dto.DateOfLastLicenseWarning
            End Get
            Set
                SetAndSave(NameOf(DateOfLastLicenseWarning), Value)
            End Set
        End Property

        ''' <summary>
        ''' The getter creates a default object on the DTO without saving. Changes made to the
        ''' returned object are persisted only by some later Save.
        ''' </summary>
        Public Property UserCheckState As UserDeactivationState Implements ISystemState.UserCheckState
            Get
                If _dto.UserCheckState Is Nothing Then
                    _dto.UserCheckState = New UserDeactivationState()
                End If

                Return _dto.UserCheckState
            End Get
            Set
                SetAndSave(NameOf(UserCheckState), Value)
            End Set
        End Property

        Public Property CleanPendingUpdateFolderIsOngoing As Boolean Implements ISystemState.CleanPendingUpdateFolderIsOngoing
            Get
                Return _dto.CleanPendingUpdateFolderIsOngoing
            End Get
            Set(value As Boolean)
                SetAndSave(NameOf(CleanPendingUpdateFolderIsOngoing), value)
            End Set
        End Property

        ''' <summary>
        ''' Boolean? is neither primitive nor in IsSimpleType's list, so every assignment saves,
        ''' even when the value is unchanged.
        ''' </summary>
        Public Property SystemIsCompatibleWithShapeStylesLivePreview As Boolean? Implements ISystemState.SystemIsCompatibleWithShapeStylesLivePreview
            Get
                Return _dto.SystemIsCompatibleWithShapeStylesLivePreview
            End Get
            Set(value As Boolean?)
                SetAndSave(NameOf(SystemIsCompatibleWithShapeStylesLivePreview), value)
            End Set
        End Property

        Public Property DefaultPptTemplateIsFromLorviLin As Boolean Implements ISystemState.DefaultPptTemplateIsFromLorviLin
            Get
                Return _dto.DefaultPptTemplateIsFromLorviLin
            End Get
            Set(value As Boolean)
                SetAndSave(NameOf(DefaultPptTemplateIsFromLorviLin), value)
            End Set
        End Property

        Public Property HasWelcomeOnboardingYetToBeShown As Boolean Implements ISystemState.HasWelcomeOnboardingYetToBeShown
            Get
                Return _dto.HasWelcomeOnboardingYetToBeShown
            End Get
            Set(value As Boolean)
                SetAndSave(NameOf(HasWelcomeOnboardingYetToBeShown), value)
            End Set
        End Property

        Public Property HasOnboardingYetToBeShownInPowerPoint As Boolean Implements ISystemState.HasOnboardingYetToBeShownInPowerPoint
            Get
                Return _dto.HasOnboardingYetToBeShownInPowerPoint
            End Get
            Set(value As Boolean)
                SetAndSave(NameOf(HasOnboardingYetToBeShownInPowerPoint), value)
            End Set
        End Property

        Public Property HasOnboardingYetToBeShownInExcel As Boolean Implements ISystemState.HasOnboardingYetToBeShownInExcel
            Get
                Return _dto.HasOnboardingYetToBeShownInExcel
            End Get
            Set(value As Boolean)
                SetAndSave(NameOf(HasOnboardingYetToBeShownInExcel), value)
            End Set
        End Property

        Public Property HasOnboardingYetToBeShownInWord As Boolean Implements ISystemState.HasOnboardingYetToBeShownInWord
            Get
                Return _dto.HasOnboardingYetToBeShownInWord
            End Get
            Set(value As Boolean)
                SetAndSave(NameOf(HasOnboardingYetToBeShownInWord), value)
            End Set
        End Property

        Public Property HaveNewIconsYetToBePresented As Boolean Implements ISystemState.HaveNewIconsYetToBePresented
            Get
                Return _dto.HaveNewIconsYetToBePresented
            End Get
            Set(value As Boolean)
                SetAndSave(NameOf(HaveNewIconsYetToBePresented), value)
            End Set
        End Property

        Public Property HasLinkEvolutionYetToBePresented As Boolean Implements ISystemState.HasLinkEvolutionYetToBePresented
            Get
                Return _dto.HasLinkEvolutionYetToBePresented
            End Get
            Set(value As Boolean)
                SetAndSave(NameOf(HasLinkEvolutionYetToBePresented), value)
            End Set
        End Property

        Public Property HasTemplatesAndStylesYetToBePresented As Boolean Implements ISystemState.HasTemplatesAndStylesYetToBePresented
            Get
                Return _dto.HasTemplatesAndStylesYetToBePresented
            End Get
            Set(value As Boolean)
                SetAndSave(NameOf(HasTemplatesAndStylesYetToBePresented), value)
            End Set
        End Property

        Public Property DefaultLibraryIsOutdated As Boolean Implements ISystemState.DefaultLibraryIsOutdated
            Get
                Return _dto.DefaultLibraryIsOutdated
            End Get
            Set(value As Boolean)
                SetAndSave(NameOf(DefaultLibraryIsOutdated), value)
            End Set
        End Property

        Public Property HasTableStylesYetToBePresented As Boolean Implements ISystemState.HasTableStylesYetToBePresented
            Get
                Return _dto.HasTableStylesYetToBePresented
            End Get
            Set(value As Boolean)
                SetAndSave(NameOf(HasTableStylesYetToBePresented), value)
            End Set
        End Property

        Public Property ExcelTableStylesImportedInPowerPoint As Boolean Implements ISystemState.ExcelTableStylesImportedInPowerPoint
            Get
                Return _dto.ExcelTableStylesImportedInPowerPoint
            End Get
            Set
                SetAndSave(NameOf(ExcelTableStylesImportedInPowerPoint), Value)
            End Set
        End Property

        ''' <summary>
        ''' A Dictionary is not a simple type, so assigning one always saves. Mutating the returned
        ''' dictionary does not save; UpdateLastUsedFormat calls Save itself for that reason.
        ''' </summary>
        Public Property LastUsedDynamicLibraryFormat As Dictionary(Of String, String) Implements ISystemState.LastUsedDynamicLibraryFormat
            Get
                Return _dto.LastUsedDynamicLibraryFormat
            End Get
            Set
                SetAndSave(NameOf(LastUsedDynamicLibraryFormat), Value)
            End Set
        End Property

        Public Property PendingPowerPointTemplatesChanges As Boolean Implements ISystemState.PendingPowerPointTemplatesChanges
            Get
                Return _dto.PendingPowerPointTemplatesChanges
            End Get
            Set
                SetAndSave(NameOf(PendingPowerPointTemplatesChanges), Value)
            End Set
        End Property

        Public Property PendingPowerPointTableStylesChanges As Boolean Implements ISystemState.PendingPowerPointTableStylesChanges
            Get
                Return _dto.PendingPowerPointTableStylesChanges
            End Get
            Set
                SetAndSave(NameOf(PendingPowerPointTableStylesChanges), Value)
            End Set
        End Property

        ''' <summary>
        ''' The interface name differs from the DTO property name, so the DTO name is passed.
        ''' SetAndSave looks properties up on SystemStateDto and would not find the interface name.
        ''' </summary>
        Public Property HasPendingPowerPointDefaultTemplateChanges As Boolean Implements ISystemState.HasPendingPowerPointDefaultTemplateChanges
            Get
                Return _dto.PendingPowerPointDefaultTemplateChange
            End Get
            Set
                SetAndSave(NameOf(SystemStateDto.PendingPowerPointDefaultTemplateChange), Value)
            End Set
        End Property

        Public Property HasPendingPowerPointTemplatesOrderChanges As Boolean Implements ISystemState.HasPendingPowerPointTemplatesOrderChanges
            Get
                Return _dto.PendingPowerPointTemplatesOrderChange
            End Get
            Set
                SetAndSave(NameOf(SystemStateDto.PendingPowerPointTemplatesOrderChange), Value)
            End Set
        End Property

        Public Property PendingExcelThemesChanges As Boolean Implements ISystemState.PendingExcelThemesChanges
            Get
                Return _dto.PendingExcelThemesChanges
            End Get
            Set
                SetAndSave(NameOf(PendingExcelThemesChanges), Value)
            End Set
        End Property
        Public Property PendingWordTemplatesChanges As Boolean Implements ISystemState.PendingWordTemplatesChanges
            Get
                Return _dto.PendingWordTemplatesChanges
            End Get
            Set
                SetAndSave(NameOf(PendingWordTemplatesChanges), Value)
            End Set
        End Property

        ''' <summary>
        ''' A ReadOnlyCollection is not a simple type, so every assignment saves regardless of
        ''' content.
        ''' </summary>
        Public Property AlreadyShownAssistantWindows As ReadOnlyCollection(Of FeatureTimestamp) Implements ISystemState.AlreadyShownAssistantWindows
            Get
                Return _dto.AlreadyShownAssistantWindows
            End Get
            Set
                SetAndSave(NameOf(AlreadyShownAssistantWindows), Value)
            End Set
        End Property

        Public Property DateOfLorviLinFirstLoad As Date Implements ISystemState.DateOfLorviLinFirstLoad
            Get
                Return _dto.DateOfLorviLinFirstLoad
            End Get
            Set
                SetAndSave(NameOf(DateOfLorviLinFirstLoad), Value)
            End Set
        End Property

        Public Property UserHasAlreadySeenTableStylesContextMenu As Boolean Implements ISystemState.UserHasAlreadySeenTableStylesContextMenu
            Get
                Return _dto.UserHasAlreadySeenTableStylesContextMenu
            End Get
            Set
                SetAndSave(NameOf(UserHasAlreadySeenTableStylesContextMenu), Value)
            End Set
        End Property

        ''' <summary>
        ''' Date? is in the simple list, so setting the same date is skipped. When the stored value
        ''' is Nothing, the equality test is Nothing, which If treats as False, so the value is
        ''' saved.
        ''' </summary>
        Public Property LastUsedDate As Date? Implements ISystemState.LastUsedDate
            Get
                Return _dto.LastUsedDate
            End Get
            Set
                SetAndSave(NameOf(LastUsedDate), Value)
            End Set
        End Property

        Public Property LastOpenFolderToAddPdfDuringFinalization As String Implements ISystemState.LastOpenFolderToAddPdfDuringFinalization
            Get
                Return _dto.LastOpenFolderToAddPdfDuringFinalization
            End Get
            Set
                SetAndSave(NameOf(LastOpenFolderToAddPdfDuringFinalization), Value)
            End Set
        End Property

        Public Property LastActivationRequestSent As Date? Implements ISystemState.LastActivationRequestSent
            Get
                Return _dto.LastActivationRequestSent
            End Get
            Set
                SetAndSave(NameOf(LastActivationRequestSent), Value)
            End Set
        End Property

        Public Property LastLibraryAccessRequestSent As Date? Implements ISystemState.LastLibraryAccessRequestSent
            Get
                Return _dto.LastLibraryAccessRequestSent
            End Get
            Set
                SetAndSave(NameOf(LastLibraryAccessRequestSent), Value)
            End Set
        End Property

        Public Property IsPreviewMode As Boolean Implements ISystemState.IsPreviewMode
            Get
                Return _dto.IsPreviewMode
            End Get
            Set
                SetAndSave(NameOf(IsPreviewMode), Value)
            End Set
        End Property

        Public Property HighlightTextLinksInWordHasBeenForced As Boolean Implements ISystemState.HighlightTextLinksInWordHasBeenForced
            Get
                Return _dto.HighlightTextLinksInWordHasBeenForced
            End Get
            Set
                SetAndSave(NameOf(HighlightTextLinksInWordHasBeenForced), Value)
            End Set
        End Property

        Public Property PowerBiLanguage As String Implements ISystemState.PowerBiLanguage
            Get
                ' The detected language is a fallback only: it is not stored, and it is detected
                ' again on each read until a value is set.
                Return If(_dto.PowerBiLanguage, LanguageDetector.GetPowerBiLanguage())
            End Get
            Set
                SetAndSave(NameOf(PowerBiLanguage), Value)
            End Set
        End Property

        Public Property LocalUpdateLorviLinPlusThumbprint As String Implements ISystemState.LocalUpdateLorviLinPlusThumbprint
            Get
                Return _dto.LocalUpdateLorviLinPlusThumbprint
            End Get
            Set(value As String)
                SetAndSave(NameOf(LocalUpdateLorviLinPlusThumbprint), value)
            End Set
        End Property

        ''' <summary>
        ''' Assigns by reflection on the DTO and then persists, skipping Save when a simple-typed
        ''' value is unchanged. valueName must name a public property of SystemStateDto.
        ''' </summary>
        Private Sub SetAndSave(valueName As String, value As Object)
            Dim propertyInfo As PropertyInfo = _dto.[GetType]().GetProperty(valueName)
            ' While a load is in progress the value is only assigned, so no write to the file
            ' starts in the middle of a deserialization.
            If _deserializing Then
                propertyInfo.SetValue(_dto, value)
                Return
            End If

            ' Example: setting IsPreviewMode to True when it is already True returns here without
            ' a write. For a type that is not simple, or a stored Nothing, the code falls through
            ' and saves.
            If IsSimpleType(propertyInfo.PropertyType) AndAlso propertyInfo.GetValue(_dto)?.Equals(value) Then
                Return
            End If
            propertyInfo.SetValue(_dto, value)
            Save()
        End Sub

        ''' <summary>
        ''' Primitive covers types such as Boolean, Integer and Double, while Nullable(Of Boolean)
        ''' is not primitive and is not listed. Only these types get the unchanged-value short cut
        ''' in SetAndSave.
        ''' </summary>
        Private Shared Function IsSimpleType(type As Type) As Boolean

            Dim simpleTypeTypes() = {
                    GetType([String]),
                    GetType([Decimal]),
                    GetType(DateTime),
                    GetType(DateTime?),
                    GetType(DateTimeOffset),
                    GetType(TimeSpan)
                }
            Return type.IsPrimitive OrElse simpleTypeTypes.Contains(type)
        End Function
    End Class
End Namespace
