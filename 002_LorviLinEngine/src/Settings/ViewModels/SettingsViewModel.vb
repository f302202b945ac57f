' Builds the view models behind the settings window. SettingsViewModel creates one view model per
' tab, gives most of them the same EffectiveSettings instance, and passes its injected services on
' to the templates-and-styles tab. The About tab reads license data, the version and the active
' options, and offers commands to renew the license, force an update and open files or web pages.
' The Print tab reads and writes a PrintSettings object built for the active PowerPoint
' presentation. It keeps two-sided printing, facing-page layout use and the chosen blank layout
' consistent with each other. Tabs that depend on PowerPoint or on the user's features are created
' only when their visibility flag is set.
Imports System.ComponentModel
Imports System.Windows.Input
Imports System.Xaml
Imports ManagedWinapi.Hooks.KeyboardMouse
Imports LorviLin.Common
Imports LorviLin.Common.Extensions
Imports LorviLin.Common.Wpf
Imports LorviLin.Engine.Activation.UI
Imports LorviLin.Engine.Config.AccountSettings.EffectiveSettings
Imports LorviLin.Engine.Config.LocalSettings
Imports LorviLin.Engine.Config.TabPosition
Imports LorviLin.Engine.Config.Toolbox.Settings
Imports LorviLin.Engine.Config.UpdateSystem
Imports LorviLin.Engine.Excel
Imports LorviLin.Engine.LibraryV2.UI.Settings
Imports LorviLin.Engine.PowerPoint.AddinExplorerPane.ViewModels
Imports LorviLin.Engine.PowerPoint.Templates.Repositories
Imports LorviLin.Engine.PowerPoint.Templates.UI
Imports LorviLin.Engine.PowerPoint.Templates.UI.Publish
Imports LorviLin.Engine.PowerpointToolbox.Print
Imports LorviLin.Engine.Settings.Languages
Imports LorviLin.Engine.Settings.Views
Imports LorviLin.Engine.TemplatesAndStyles.Infra
Imports LorviLin.Engine.Tools
Imports LorviLin.Engine.Tools.AutoUpdate
Imports LorviLin.Engine.Tools.Licensing
Imports LorviLin.Engine.Tools.LorviLinTheme.Commands
Imports LorviLin.Engine.Tools.UI.UserPrompts
Imports LorviLin.Engine.OfficeAddin.TemplatesAndStylesChange
Imports LorviLin.Engine.Translation.GoogleAzure

Namespace Settings.ViewModels
    ''' <summary>
    ''' Root view model for the settings window: it builds every tab view model once, in the
    ''' constructor, and exposes each through a read-only property.
    ''' </summary>
    Public Class SettingsViewModel
        Inherits Common.Wpf.NotifyPropertyChangedBase

        Private ReadOnly _templatesAndStylesChangeHandler As TemplatesAndStylesChangeHandler
        Private ReadOnly _userPromptService As IUserPromptService

        Private ReadOnly _onlineFileStorageWrapperFactory As OnlineFileStorageWrapperFactory
        Private ReadOnly _templatesAndStylesOutdatedEventProcessor As TemplatesAndStylesOutdatedEventProcessor
        Private ReadOnly _modifiedTemplateRepositoryDetector As ModifiedTemplateRepositoryDetector
        Private ReadOnly _libraryRootToTemplatesFolderMappingHelper As ILibraryRootsToTemplateFolderMappingHelper

        Public ReadOnly Property IsPrintTabVisible As Boolean
        Public ReadOnly Property IsSlideConverterTabVisible As Boolean
        Public ReadOnly Property IsAiPaneTabVisible As Boolean
        Public ReadOnly Property AboutTabViewModel As AboutTabViewModel
        Public ReadOnly Property ChartsTabViewModel As ChartsTabViewModel
        Public ReadOnly Property LibraryTabViewModel As LibrarySettingsViewModel
        Public ReadOnly Property ExportTabViewModel As ExportSettingsViewModel
        Public ReadOnly Property PrintTabViewModel As PrintTabViewModel
        Public ReadOnly Property TemplatesAndStylesTabViewModel As TemplatesAndStylesTabViewModel
        Public ReadOnly Property ShortcutsTabViewModel As ShortCutsTab
        Public ReadOnly Property MiscTabViewModel As MiscTabViewModel
        Public ReadOnly Property SlideConverterTabViewModel As SlideConverterTabViewModel
        Public ReadOnly Property AiPaneTabViewModel As AiPaneTabViewModel
        Public ReadOnly Property PreviewTabViewModel As PreviewTabViewModel

        Public Sub New(
            templateRepositoriesProvider As ITemplateRepositoryReadersProvider,
            templateLibraryRootsHelper As Config.UpdateSystem.ConfigurationFromLibraries.Templates.TemplateLibraryRootsHelper,
            templatesAndStylesChangeHandler As TemplatesAndStylesChangeHandler,
            userPromptService As IUserPromptService,
            onlineFileStorageWrapperFactory As OnlineFileStorageWrapperFactory,
            templatesPublishRequirementsSequenceFactory As TemplatesPublishRequirementsSequenceFactory,
            templatesAndStylesOutdatedEventProcessor As TemplatesAndStylesOutdatedEventProcessor,
            modifiedTemplateRepositoryDetector As ModifiedTemplateRepositoryDetector,
            libraryRootToTemplatesFolderMappingHelper As ILibraryRootsToTemplateFolderMappingHelper,
            optionSystem As IOptionSystem
        )
            _templatesAndStylesChangeHandler = templatesAndStylesChangeHandler
            _userPromptService = userPromptService
            _onlineFileStorageWrapperFactory = onlineFileStorageWrapperFactory
            _templatesAndStylesOutdatedEventProcessor = templatesAndStylesOutdatedEventProcessor
            _modifiedTemplateRepositoryDetector = modifiedTemplateRepositoryDetector
            _libraryRootToTemplatesFolderMappingHelper = libraryRootToTemplatesFolderMappingHelper

            ' The print tab needs an open PowerPoint window, since PrintTabViewModel reads the
            ' active presentation; with zero windows the flag is False and PrintTabViewModel stays
            ' Nothing.
            _IsPrintTabVisible = Engine.IsPowerPoint AndAlso Engine.PowerPoint.Application.Windows.Count <> 0
            ' Integrators always get the AI pane tab; OrElse skips the preview-mode and
            ' UserIsFromPyramid checks for them, and other users need both of those checks to be
            ' True.
            _IsAiPaneTabVisible = FeatureManager.GetInstance().IsIntegrator() OrElse (SystemState.Instance.IsPreviewMode AndAlso FeatureManager.UserIsFromPyramid())

            ' Every tab that takes settings receives this one object, so they all read and write
            ' the same effective settings.
            Dim currentEffectiveSettings As IEffectiveSettings = EffectiveSettings.Instance
            Dim currentUserSettings = UserSettings.Instance
            _AboutTabViewModel = New AboutTabViewModel(currentEffectiveSettings)
            _ChartsTabViewModel = New ChartsTabViewModel(currentEffectiveSettings)
            _LibraryTabViewModel = New LibrarySettingsViewModel(currentEffectiveSettings)
            _ExportTabViewModel = New ExportSettingsViewModel(currentEffectiveSettings)
            ' Views must check IsPrintTabVisible before using PrintTabViewModel, because the
            ' property stays Nothing whenever the flag is False; the same holds for the slide
            ' converter and AI pane tabs below.
            If IsPrintTabVisible Then
                _PrintTabViewModel = New PrintTabViewModel
            End If
            ' The templates-and-styles tab is the only tab that needs the injected services; this
            ' class only stores them and hands them on.
            _TemplatesAndStylesTabViewModel = New TemplatesAndStylesTabViewModel(currentEffectiveSettings, New LocalPathBrowser(), templateRepositoriesProvider, templateLibraryRootsHelper, _templatesAndStylesChangeHandler, _userPromptService, _onlineFileStorageWrapperFactory, templatesPublishRequirementsSequenceFactory, _templatesAndStylesOutdatedEventProcessor, _modifiedTemplateRepositoryDetector, _libraryRootToTemplatesFolderMappingHelper, optionSystem)
            _ShortcutsTabViewModel = New ShortCutsTab()
            _MiscTabViewModel = New MiscTabViewModel(currentEffectiveSettings, currentUserSettings)
            _PreviewTabViewModel = New PreviewTabViewModel

            ' Unlike the print tab, the slide converter tab only requires running inside
            ' PowerPoint, even with no window open.
            _IsSlideConverterTabVisible = Engine.IsPowerPoint
            If IsSlideConverterTabVisible Then
                _SlideConverterTabViewModel = New SlideConverterTabViewModel
            End If
            If IsAiPaneTabVisible Then
                _AiPaneTabViewModel = New AiPaneTabViewModel()
            End If

        End Sub

        ''' <summary>
        ''' Starts loading the library tab without awaiting it, so this returns before loading
        ''' finishes; the constructor does not call it, so the owner must call it once the view
        ''' model exists.
        ''' </summary>
        Public Sub InitializeLibrarySettingsViewModel()
            LibraryTabViewModel.InitializeAsync().FireAndForget()
        End Sub


    End Class

    ''' <summary>
    ''' View model for the About tab: it shows the version, license holder, active options and
    ''' expiry date, and holds the renew, update and open-file commands.
    ''' </summary>
    Public Class AboutTabViewModel
        Inherits Common.Wpf.NotifyPropertyChangedBase

        ''' <summary>
        ''' Not ReadOnly because ShowRenewLicenseForm reloads it; it may be Nothing, and the license
        ''' properties then return empty strings.
        ''' </summary>
        Private _license As CryptoLicenseWrapper
        Private ReadOnly _effectiveSettings As IEffectiveSettings
        ''' <summary>
        ''' Shared, so once the tab position changes, the flag stays True for every later
        ''' AboutTabViewModel in the process and the restart message keeps showing; no shown code
        ''' resets it.
        ''' </summary>
        Private Shared _hasLorviLinTabPositionChanged As Boolean

        ''' <summary>
        ''' Full weekday name, day without a leading zero, full month name and four-digit year,
        ''' formatted with the add-in's UI culture rather than the system culture.
        ''' </summary>
        Private Const ExpirationDateStringFormat As String = "dddd d MMMM yyyy"

        Public Sub New(effectiveSettings As IEffectiveSettings)
            _license = LicensingSystem.GetLicense(False)
            _effectiveSettings = effectiveSettings
            _LorviLinTabPositionChangedMessage = Common.Language.Messages.Instance.Common.Settings.PleaseRestartApplication
        End Sub

        Public ReadOnly Property LorviLinTabPositionChangedMessage As String

        Public ReadOnly Property Version As String
            Get
                Return Common.Helpers.VersionHelper.GetCurrentVersion().ToString
            End Get
        End Property

        ''' <summary>
        ''' Evaluated once, when the instance is created; a major version of 16 gives True, and 15
        ''' gives False.
        ''' </summary>
        Public ReadOnly Property OfficeVersionIsAbove2013 As Boolean = OfficeVersionHelper.GetMajorVersionNumber() > 15

        Public ReadOnly Property LicensedUser As String
            Get
                ' With no license, the null-conditional yields Nothing, which If treats as False,
                ' so the result is an empty string instead of an error.
                Return If(_license?.HasUserData, _license.UserData, String.Empty)
            End Get
        End Property

        Public ReadOnly Property Options As String
            Get
                Dim activeOptions = OptionSystem.EnumerateActiveOptionsInOrder()
                ' Descriptions are joined in the option system's order, so two active options give
                ' "first, second"; with no active options the result is an empty string.
                Return String.Join(", ", activeOptions.Select(Function(o) o.GetDescription))
            End Get
        End Property

        Public ReadOnly Property ExpirationDate As String
            Get
                Return If(_license?.HasDateExpires, _license.DateExpires.ToString(ExpirationDateStringFormat, Common.Language.LangManager.LorviLinUICulture), String.Empty)
            End Get
        End Property

        Public ReadOnly Property Language As LanguageViewModel = New LanguageViewModel

        Public Property LorviLinTabPosition As LorviLinTabPosition
            Get
                Return _effectiveSettings.LorviLinTabPosition
            End Get
            Set(value As LorviLinTabPosition)
                ' Returning on an equal value keeps a reselection of the current position from
                ' raising the restart flag.
                If _effectiveSettings.LorviLinTabPosition = value Then Return
                _effectiveSettings.LorviLinTabPosition = value
                Me.HasLorviLinTabPositionChanged = True
                ' Only the flag is announced; no change notification is raised for
                ' LorviLinTabPosition itself.
                NotifyPropertyChanged(NameOf(HasLorviLinTabPositionChanged))
            End Set
        End Property

        Public Property HasLorviLinTabPositionChanged As Boolean
            Get
                Return _hasLorviLinTabPositionChanged
            End Get
            Private Set(value As Boolean)
                _hasLorviLinTabPositionChanged = value
            End Set
        End Property

        Public ReadOnly Property UpdateCommand As ICommand
            Get
                ' A new ActionCommand is created on every read of this property, while the other
                ' commands are created once per instance.
                Return New ActionCommand(AddressOf ShowRenewLicenseForm, True, "Settings about update")
            End Get
        End Property

        ''' <summary>
        ''' Shows the activation screen prefilled with the user's mail address, then reloads the
        ''' license so the view shows whatever was entered.
        ''' </summary>
        Private Sub ShowRenewLicenseForm()
            ActivationScreenDisplayer.Display(Common.Language.Messages.Instance.Onboarding.ActivationWindow.EnterEmailOrLicenseCode, LicensingSystem.GetUserMail.Address)
            _license = LicensingSystem.GetLicense(False)
            ' These three properties read the license on each get, so raising the notifications is
            ' enough to make the view re-read the new values.
            NotifyPropertyChanged(NameOf(ExpirationDate))
            NotifyPropertyChanged(NameOf(LicensedUser))
            NotifyPropertyChanged(NameOf(Options))
        End Sub

        Public ReadOnly Property UpdateVersionCommand As ICommand = New ActionCommand(AddressOf UpdateVersion, True, "Settings about update version")

        ''' <summary>
        ''' The checks run in order and only the first failing one is reported: no update channel,
        ''' then BITS failing to start, then the process-count check; the forced update runs only
        ''' when all three pass.
        ''' </summary>
        Private Shared Sub UpdateVersion()
            If EffectiveSettings.Instance.UpdateChannel = WebUpdate.UpdateChannel.None Then
                UpdateErrorNotifier.Notify(Common.Language.Messages.Instance.AutoUpdate.UpdateChannelNotSet)
            ElseIf Not Common.Bits.BitsService.StartBits() Then
                UpdateErrorNotifier.Notify(Common.Language.Messages.Instance.CustomizationExchange.BitsServiceIsNotRunning)
            ElseIf Common.Processes.OfficeProcesses.CountLorviLinAppsStartedFromCurrentInstall() > Common.Processes.OfficeProcesses.CountStartedOfficeAppsInCurrentSession() Then
                UpdateErrorNotifier.Notify(Common.Language.Messages.Instance.AutoUpdate.MultipleUserInstall)
            Else
                AutoUpdaterRepository.UpdateForcerInstance.TryForceUpdateByClosingOtherApps()
            End If
        End Sub

        ''' <summary>
        ''' The command parameter must be a String, because DirectCast throws for any other type;
        ''' the string goes unchanged to Process.Start.
        ''' </summary>
        Public ReadOnly Property OpenWebsiteCommand As ICommand = New ActionCommand(Sub(o) OpenPath(DirectCast(o, String)), True, "Settings about open web site")

        Private Shared Sub OpenPath(path As String)
            Process.Start(path)
        End Sub

        Public ReadOnly Property OpenThirdPartyNoticesCommand As ICommand = New ActionCommand(Sub()
                                                                                                  ' The notices file is expected next to the add-in
                                                                                                  ' binaries.
                                                                                                  Dim path = Common.Helpers.PathHelper.Combine(Common.Config.FileSystem.BinariesFolder, "ThirdPartyNotices.txt")
                                                                                                  OpenPath(path)
                                                                                              End Sub, True, "Settings about third party notices")

    End Class

    ''' <summary>
    ''' View model for the Print tab: each property writes straight through to the PrintSettings of
    ''' the presentation that was active at construction.
    ''' </summary>
    Public Class PrintTabViewModel
        Inherits Common.Wpf.NotifyPropertyChangedBase

        Private ReadOnly _printSettings As PrintSettings

        Public Property TwoSidePrinting As Boolean
            Get
                Return _printSettings.TwoSides
            End Get
            Set(value As Boolean)
                _printSettings.TwoSides = value
                NotifyPropertyChanged(NameOf(TwoSidePrinting))

                ' Can't use blank pages with 1 sided prints
                If value = False Then
                    ' Going through the property rather than the field also raises its change
                    ' notification.
                    Me.UseLayoutForAutogeneratedFacingPages = False
                End If
            End Set
        End Property
        Public Property UseLayoutForAutogeneratedFacingPages As Boolean
            Get
                Return _printSettings.UseAutogeneratedFacingPageLayout
            End Get
            Set(value As Boolean)
                _printSettings.UseAutogeneratedFacingPageLayout = value
                NotifyPropertyChanged(NameOf(UseLayoutForAutogeneratedFacingPages))
                ' Turning the option on with no blank layout chosen selects the first entry of
                ' Layouts, so Layouts must not be empty at that point; a layout that is already
                ' chosen is kept.
                If value AndAlso String.IsNullOrEmpty(Me.SelectedAutogeneratedPagesLayout) Then
                    Me.SelectedAutogeneratedPagesLayout = Me.Layouts.First
                End If
            End Set
        End Property
        Public Property RemoveRedundantDividers As Boolean
            Get
                Return _printSettings.RemoveRedundantSections
            End Get
            Set(value As Boolean)
                _printSettings.RemoveRedundantSections = value
                NotifyPropertyChanged(NameOf(RemoveRedundantDividers))
            End Set
        End Property
        Public ReadOnly Property Layouts As IEnumerable(Of String)
            Get
                Return _printSettings.GetAllDesignsAndLayouts
            End Get
        End Property
        Public Property [SelectedLayout] As String
            Get
                Return _printSettings.LayoutFullName
            End Get
            Set(value As String)
                ' Equal values return early with no notification, whereas TwoSidePrinting,
                ' UseLayoutForAutogeneratedFacingPages and RemoveRedundantDividers notify on every
                ' write.
                If _printSettings.LayoutFullName = value Then Return
                _printSettings.LayoutFullName = value
                NotifyPropertyChanged(NameOf([SelectedLayout]))
            End Set
        End Property

        Public Property SelectedAutogeneratedPagesLayout As String
            Get
                Return _printSettings.BlankLayoutFullName
            End Get
            Set(value As String)
                If _printSettings.BlankLayoutFullName = value Then Return
                _printSettings.BlankLayoutFullName = value
                NotifyPropertyChanged(NameOf([SelectedAutogeneratedPagesLayout]))
            End Set
        End Property

        ''' <summary>
        ''' In SettingsViewModel this runs only when PowerPoint has a window open, so an active
        ''' presentation is available to read.
        ''' </summary>
        Public Sub New()
            Dim activePresentation = Engine.PowerPoint.Application.ActivePresentation
            _printSettings = New PrintSettings(activePresentation)
        End Sub

    End Class

End Namespace
