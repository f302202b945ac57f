' Drives a setup-generation dialog: on construction it starts two background loads, one for the
' generation queue size and one for the available versions, then waits for the user to pick a
' version and options. The generate command builds a SetupConfiguration from the selected version,
' the option flags and the Setup chosen by UseKeyvaultSigningCertificate, sends it with
' CustomizationInfo to SetupGenerationService, shows a pending toast and sets ShouldBeClosed.
' Enabled, IsLoading and ErrorMessageViewModel carry busy and failure state, and every failure
' path goes through HandleError. Options that depend on the version are shown or applied only when
' the selected version reaches fixed minimum versions.
Imports System.Windows.Input
Imports LorviLin.Common
Imports LorviLin.Common.Extensions
Imports LorviLin.Common.Language.LanguageEnums
Imports LorviLin.Common.Logging
Imports LorviLin.Common.Wpf
Imports LorviLin.Engine.Tools.AutoUpdate
Imports LorviLin.Engine.Tools.NinjectHelpers
Imports LorviLin.Engine.Tools.UI.WPF
Imports LorviLin.Engine.Tools.UI.WPF.Toasters
Imports LorviLin.Engine.Tools.UI.WPF.Toasters.ViewModels
Imports LorviLin.Engine.Tools.LorviLinTheme.Commands

Namespace IntegratorTools.ViewModels
    Public Class SetupGenerationViewModel
        Inherits NotifyPropertyChangedBase

        Private Shared ReadOnly _
            FirstVersionWithKeepExistingConfigFlag As _
                New Version(6, 8, 21, 0)

        Private Shared ReadOnly FirstVersionWithUpdateService As New Version(6, 8, 17, 2)

        ''' <summary>
        ''' Filled by GetLorviLinVersions; its keys are the source of LorviLinVersions.
        ''' </summary>
        Private _lorviLinVersionToSetupsMap As Dictionary(Of String, Setup())

        ''' <summary>
        ''' Starts True; HandleError leaves it False only for blocking errors, and
        ''' GenerateAndPublishSetup sets it False while a request runs.
        ''' </summary>
        Private _enabled As Boolean = True
        Private _isLoading As Boolean = False
        Public Property Enabled As Boolean
            Get
                Return _enabled
            End Get
            Set(value As Boolean)
                _enabled = value
                NotifyPropertyChanged("Enabled")
            End Set
        End Property

        Public Property IsLoading As Boolean
            Get
                Return _isLoading
            End Get
            Set(value As Boolean)
                _isLoading = value
                NotifyPropertyChanged("IsLoading")
            End Set
        End Property

        Public Property ErrorMessageViewModel As New MessageAreaViewModel
        Public Property LorviLinVersions As List(Of String)
        Private _selectedVersion As String
        Public Property SelectedVersion As String
            Get
                Return _selectedVersion
            End Get
            Set(value As String)
                _selectedVersion = value
                ' The three dependent read-only properties are computed from SelectedVersion, so
                ' they are announced together here to make the view re-read them.
                NotifyPropertiesChanged("SelectedVersion", "EnableStart", "KeepExistingConfigOptionIsDisplayed",
                                        "UpdateServiceOptionIsDisplayed")
            End Set
        End Property

        ''' <summary>
        ''' Built anew on each read from one of two fixed strings, switched by
        ''' UseKeyvaultSigningCertificate; only its Certificate is used, in GenerateAndPublishSetup.
        ''' </summary>
        Private ReadOnly Property SelectedSetup As Setup
            Get
                If UseKeyvaultSigningCertificate Then
                    Return New Setup("17F5438CA47549AE75935C776A23493142344089")
                Else
                    Return New Setup("AF9AD9F32C3FE0227E0DDFBFD36E7C7F5AAF321A")
                End If
            End Get
        End Property

        Public ReadOnly Property CustomizationInfo As IBasicClientInfo
        Public Property QueueStatusViewModel As New MessageAreaViewModel

        Public ReadOnly Property EnableStart As Boolean
            Get
                ' Stays False until GetLorviLinVersions selects a version, and also stays False
                ' when the version list comes back empty.
                Return SelectedVersion IsNot Nothing
            End Get
        End Property
        Private _shouldBeClosed As Boolean

        Public Property ShouldBeClosed As Boolean
            Get
                Return _shouldBeClosed
            End Get
            Set(value As Boolean)
                _shouldBeClosed = value
                NotifyPropertyChanged("ShouldBeClosed")
            End Set
        End Property

        ''' <summary>
        ''' WithUpdateService and KeepExistingConfig are sent only when the selected version
        ''' supports them; GenerateAndPublishSetup combines each flag with its version check using
        ''' AndAlso.
        ''' </summary>
        Public Property WithUpdateService As Boolean = True
        Public Property WithMonitoringService As Boolean = True
        Public Property KeepExistingConfig As Boolean = False

        Public ReadOnly Property UpdateServiceOptionIsDisplayed As Boolean
            Get
                Return CanHaveUpdateService(SelectedVersion)
            End Get
        End Property

        Public ReadOnly Property KeepExistingConfigOptionIsDisplayed As Boolean
            Get
                Return CanKeepExistingConfig(SelectedVersion)
            End Get
        End Property

        Public ReadOnly Property GenerateButtonCommand As ICommand = New ActionCommand(
            Sub()
                GenerateSetup()
            End Sub, True, "Generate Setup")

        Public Property UseKeyvaultSigningCertificate As Boolean = True

        ''' <summary>
        ''' Both loads start without waiting for each other. A failure to read the queue size still
        ''' leaves the form usable, but a failure to load versions passes isBlocking True and
        ''' disables it.
        ''' </summary>
        Public Sub New(customizationInfo As IBasicClientInfo)
            GetSetupQueueSize().FireAndForget(
                Sub(ex)
                    HandleError(Common.Language.Messages.Instance.Customization.ErrorGettingSetupGenerationQueueSize)
                End Sub)
            GetLorviLinVersions().FireAndForget(
                Sub(ex)
                    HandleError(Common.Language.Messages.Instance.Customization.ErrorLoadingVersions, True)
                End Sub
                )
            Me.CustomizationInfo = customizationInfo
        End Sub

        Private Sub GenerateSetup()
            ' ShouldBeClosed is reached only if generation succeeds. On an exception the handler
            ' logs the error and calls HandleError without blocking, which resets IsLoading and
            ' sets Enabled back to True so the user can retry.
            GenerateSetupAndCloseAsync().FireAndForget(
                Sub(ex)
                    Log.Fatal("\nException while triggering Setup generation pipeline")
                    Log.Fatal($"Message :{ex.Message} ")
                    Log.Fatal($"Stack Trace :\n{ex.StackTrace} ")
                    HandleError(Common.Language.Messages.Instance.Customization.ErrorSendingGenerationRequest)
                End Sub)
        End Sub

        Private Function BuildSetupsMap(versionToCertificatesMap As Dictionary(Of String, String())) As Dictionary(Of String, Setup())
            ' Each version maps to its Setups sorted by Order, so the array order does not depend
            ' on the order the thumbprints arrive in.
            Return versionToCertificatesMap.
                ToDictionary(Function(kvp) kvp.Key,
                             Function(kvp) kvp.Value.Select(Function(thumbprint) New Setup(thumbprint)) _
                                 .OrderBy(Function(setup) setup.Order).ToArray())
        End Function

        Private Sub HandleError(errorMessage As String, Optional isBlocking As Boolean = False)
            ' A blocking error disables the form, but a non-blocking one re-enables it, which also
            ' undoes the Enabled = False set at the start of GenerateAndPublishSetup.
            Enabled = Not isBlocking
            IsLoading = False
            ErrorMessageViewModel.UpdateMessage(
                $"{Common.Language.Messages.Instance.Customization.GenericErrorTitle}{Environment.NewLine}{errorMessage}",
                MessageType.Failure, Nothing)
        End Sub

        Private Shared Function CanHaveUpdateService(version As String) As Boolean
            If version Is Nothing Then
                Return False
            Else
                ' Compares as System.Version and not as text, so the string must be parseable by
                ' Version.
                Return New Version(version) >= FirstVersionWithUpdateService
            End If
        End Function

        Private Shared Function CanKeepExistingConfig(version As String) As Boolean
            If version Is Nothing Then
                Return False
            Else
                Return New Version(version) >= FirstVersionWithKeepExistingConfigFlag
            End If
        End Function

        Private Async Function GenerateSetupAndCloseAsync() As Task
            Await GenerateAndPublishSetup()
            ShouldBeClosed = True
        End Function

        Private Async Function GetLorviLinVersions() As Task
            Dim versionsFinder As VersionsFinder = New VersionsFinder
            Dim versionToCertificatesMap As Dictionary(Of String, String()) _
                = Await versionsFinder.GetVersionsToCertificateMap
            _lorviLinVersionToSetupsMap = BuildSetupsMap(versionToCertificatesMap)

            ' Sorted as versions and in descending order, so "6.10.0" comes before "6.9.5" even
            ' though it would sort after it as text, and FirstOrDefault picks the highest version.
            LorviLinVersions = _lorviLinVersionToSetupsMap.Keys.OrderByDescending(Function(version) New Version(version)).
                                ToList
            ' The setter raises EnableStart and the option-visibility notices; on an empty list
            ' this sets Nothing and EnableStart stays False.
            SelectedVersion = LorviLinVersions.FirstOrDefault()

            ' LorviLinVersions raises no change notice of its own, so it is raised here after
            ' assignment.
            NotifyPropertiesChanged("LorviLinVersions", "EnableStart")
        End Function

        Private Async Function GetSetupQueueSize() As Task
            Dim setupGenerationQueueStatus As SetupGenerationStatusDTO = Await SetupGenerationService.GetSetupQueueSize()
            ' Not binds more loosely than the comparison, so the warning appears only when the
            ' total is positive: InProgress 1 and Queued 2 give 3 and a message, while 0 and 0
            ' give none.
            If Not setupGenerationQueueStatus.InProgress + setupGenerationQueueStatus.Queued <= 0 Then _
                QueueStatusViewModel.UpdateMessage(
                    String.Format(Common.Language.Messages.Instance.Customization.SetupQueueStatus,
                                  setupGenerationQueueStatus.InProgress, setupGenerationQueueStatus.Queued),
                    MessageType.Warning,
                    Nothing)
        End Function

        Private Async Function GenerateAndPublishSetup() As Task
            IsLoading = True
            Enabled = False
            ' Version-gated flags are forced to False for older versions, so a default-True
            ' WithUpdateService never reaches a version below 6.8.17.2.
            Dim setupConfiguration As New SetupConfiguration(SelectedVersion,
                                                             WithMonitoringService,
                                                             CanHaveUpdateService(SelectedVersion) AndAlso WithUpdateService,
                                                             CanKeepExistingConfig(SelectedVersion) AndAlso KeepExistingConfig,
                                                             SelectedSetup.Certificate)

            Await SetupGenerationService.TriggerSetupGenerationAsync(setupConfiguration, CustomizationInfo)
            ' The toaster is resolved from the Ninject kernel at call time rather than injected
            ' through the constructor.
            Dim n As IToasterDisplayer = NinjectKernel.Get(Of IToasterDisplayer)()
            Dim toast As New ToasterViewModel(Common.Language.Messages.Instance.Customization.GenerateSetupPending, "")
            n.Display(toast)
            ' Enabled stays False after success because GenerateSetupAndCloseAsync then sets
            ' ShouldBeClosed.
            IsLoading = False
        End Function
    End Class
End Namespace
