' Drives an activation screen on which the user enters either an email or a license code and
' validates it, or sends an activation request to the server. Validation runs without being
' awaited: ValidateCommand starts ValidateAsync, which uses the controller's async email
' activation when the input is an email address and the synchronous license-code activation for
' anything else. Success sets ShouldBeClosed, and failure fills the error message properties. The
' request path checks the email, raises BeforeSendActivationRequest and calls
' ActivationController. Depending on the server's error type it then moves to a coworker-email
' step, shows a modal dialog or only logs. ActivationStatus, the server-failure flag and the phony
' email setting together feed CannotGetALicenseCode, so each place that changes them re-raises its
' notification.
Imports System.Windows.Input
Imports LorviLin.Common.Exceptions
Imports LorviLin.Common.Language
Imports LorviLin.Common.Logging
Imports LorviLin.Common.Wpf
Imports LorviLin.Engine.Config.LocalSettings
Imports LorviLin.Engine.Tools
Imports LorviLin.Engine.Tools.Extensions
Imports LorviLin.Engine.Tools.Licensing
Imports LorviLin.Engine.Tools.Licensing.Models
Imports LorviLin.Engine.Tools.LorviLinTheme.Commands
Imports LorviLin.Engine.Tools.LorviLinTheme.Windows
Imports LorviLin.Engine.Tools.LorviLinTheme.Windows.[Error]
Imports LorviLin.Engine.Tools.LorviLinTheme.Windows.Success
Imports LorviLin.Engine.Tools.Licensing.WebRequests
Imports LorviLin.Common.Extensions
Imports LorviLin.Stats.Tracking


Namespace Activation.UI.ViewModels

Public Class ActivationScreenViewModel
    Inherits NotifyPropertyChangedBase

    ''' <summary>
    ''' Raised only after the input has passed the email check and the busy flag is set, just before
    ''' the server call.
    ''' </summary>
    Public Event BeforeSendActivationRequest()

    ''' <summary>
    ''' Raised when the server asks for a coworker email, when the coworker is not found, and from
    ''' the Retry action of the no-admin dialog.
    ''' </summary>
    Public Event RetryActivationRequest()

    Public ReadOnly Property RequestLicenseCommand As ICommand

    Public ReadOnly Property ValidateCommand As ICommand


    Public ReadOnly Property ActivationRequestCommand As ICommand
    Public ReadOnly Property BackToLoginCommand As ICommand

    ''' <summary>
    ''' These copies of the constructor's texts let BackToLogin restore the screen after the
    ''' coworker step has replaced Title and Subtitle.
    ''' </summary>
    Private ReadOnly _initialTitle As String
    Private ReadOnly _initialSubtitle As String

    Public ReadOnly Property ActivationRequestButtonLabel As String
        Get
            ' Recomputed on every read from the controller state. It shows either the plain
            ' send-request text or the "sent on" format filled with the controller's last request
            ' date.
            Return If(CanSendActivationRequest, Messages.Instance.ServerRequest.SendRequest,
                      String.Format(Messages.Instance.ServerRequest.RequestSentOn,
                                    LastSentActivationRequestDate))
        End Get
    End Property

    Public ReadOnly Property ActivationRequestButtonTooltip As String
        Get
            ' Nothing while a request can still be sent, so a tooltip appears only when the button
            ' stands for a request already sent.
            If (CanSendActivationRequest) Then
                Return Nothing
            End If

            Return Messages.Instance.Onboarding.ActivationWindow.RequestSentOnTooltip
        End Get
    End Property

    Private _shouldBeClosed As Boolean

    ''' <summary>
    ''' Unlike the other setters, this one notifies even when the value is unchanged. Only
    ''' CloseWindow assigns it, and always to True.
    ''' </summary>
    Public Property ShouldBeClosed As Boolean
        Get
            Return _shouldBeClosed
        End Get
        Set(ByVal value As Boolean)
            _shouldBeClosed = value
            NotifyPropertyChanged()
        End Set
    End Property

    Private _isRequestBeingProcessed As Boolean

    ''' <summary>
    ''' Set to True only for the duration of the synchronous send in TrySendActivationRequest, and
    ''' reset in its Finally block.
    ''' </summary>
    Public Property IsRequestBeingProcessed As Boolean
        Get
            Return _isRequestBeingProcessed
        End Get
        Set(ByVal value As Boolean)
            If (_isRequestBeingProcessed = value) Then
                Return
            End If

            _isRequestBeingProcessed = value
            NotifyPropertyChanged()
        End Set
    End Property

    Private _title As String

    ''' <summary>
    ''' Changed only by the constructor, the CoworkerIsEmpty step and BackToLogin.
    ''' </summary>
    Public Property Title As String
        Get
            Return _title
        End Get
        Private Set
            If (_title = Value) Then
                Return
            End If

            _title = Value
            NotifyPropertyChanged()
        End Set
    End Property

    Private _subtitle As String

    Public Property Subtitle As String
        Get
            Return _subtitle
        End Get
        Private Set
            If (_subtitle = Value) Then
                Return
            End If

            _subtitle = Value
            NotifyPropertyChanged()
        End Set
    End Property

    ''' <summary>
    ''' These are auto-properties without change notification. The one input holds either an email
    ''' or a license code, and the activation path is chosen by testing it as an email address.
    ''' BackToLogin notifies CoworkerEmailInput by hand after clearing it.
    ''' </summary>
    Public Property EmailOrLicenseInput As String
    Public Property CoworkerEmailInput As String

    Private _displayActivationErrorMessage As Boolean

    Public Property DisplayActivationErrorMessage As Boolean
        Get
            Return _displayActivationErrorMessage
        End Get
        Set(ByVal value As Boolean)
            If (_displayActivationErrorMessage = value) Then
                Return
            End If

            _displayActivationErrorMessage = value
            NotifyPropertyChanged()
        End Set
    End Property

    Private _activationErrorMessage As String

    Public Property ActivationErrorMessage As String
        Get
            Return _activationErrorMessage
        End Get
        Set(ByVal value As String)
            If (_activationErrorMessage = value) Then
                Return
            End If

            _activationErrorMessage = value
            NotifyPropertyChanged()
        End Set
    End Property

    Private _activationStatus As ActivationStatuses

    ''' <summary>
    ''' Also notifies CannotGetALicenseCode, because that property turns true while the status is
    ''' EnterCoworkerEmail.
    ''' </summary>
    Public Property ActivationStatus As ActivationStatuses
        Get
            Return _activationStatus
        End Get
        Set(ByVal value As ActivationStatuses)
            If (_activationStatus = value) Then
                Return
            End If

            _activationStatus = value
            NotifyPropertyChanged()
            NotifyPropertyChanged(NameOf(CannotGetALicenseCode))
        End Set
    End Property

    Private _serverConnectionFailed As Boolean

    ''' <summary>
    ''' True after a server failure that came with no message, whenever phony email activation is
    ''' enabled, or during the coworker step. For example, a server failure with an empty message
    ''' gives True until the next validation clears the flag.
    ''' </summary>
    Public ReadOnly Property CannotGetALicenseCode As Boolean
        Get
            Return (_serverConnectionFailed OrElse _phonyEmailActivation.IsEnabled()) OrElse
                   ActivationStatus = ActivationStatuses.EnterCoworkerEmail
        End Get
    End Property

    ''' <summary>
    ''' _serverConnectionFailed is a plain field, so this property and CannotGetALicenseCode are
    ''' re-notified from UpdateErrorInformation after GetMessage may have set it.
    ''' </summary>
    Public ReadOnly Property ServerConnectionFailedAndNotPhonyEmail As Boolean
        Get
            Return _serverConnectionFailed AndAlso
                   Not _phonyEmailActivation.IsEnabled()
        End Get
    End Property
    Private _validationRunning As Boolean

    Public Property ValidationRunning As Boolean
        Get
            Return _validationRunning
        End Get
        Set(ByVal value As Boolean)
            _validationRunning = value
            NotifyPropertyChanged()
        End Set
    End Property

    Private ReadOnly _phonyEmailActivation As PhonyEmailActivation
    Private ReadOnly _activationController As ActivationController

    ''' <summary>
    ''' Both this and LastSentActivationRequestDate read live from the controller built in the
    ''' constructor.
    ''' </summary>
    Public ReadOnly Property CanSendActivationRequest As Boolean
        Get
            Return _activationController.CanSendActivationRequest
        End Get
    End Property

    Public ReadOnly Property LastSentActivationRequestDate As String
        Get
            Return _activationController.LastSentActivationRequestDate
        End Get
    End Property

    Public ReadOnly Property IsFirstActivation As Boolean

    Public Sub New(ByVal titleText As String,
                   ByVal subtitleText As String,
                   ByVal email As String,
                   ByVal firstActivation As Boolean,
                   ByVal systemState As ISystemState)
        Title = titleText
        _initialTitle = titleText
        Subtitle = subtitleText
        _initialSubtitle = subtitleText

        EmailOrLicenseInput = email
        _IsFirstActivation = firstActivation

        ' The controller depends on the system state passed in, and the request button's
        ' availability and date come from it.
        _activationController = New ActivationController(systemState)

        _RequestLicenseCommand = New ActionCommand(Sub()
                                                       ' Opens the address returned by the shared
                                                       ' ActivationController.GetActivationPage through
                                                       ' Process.Start.
                                                       Process.Start(ActivationController.GetActivationPage())
                                                   End Sub,
            True,
            "LorviLin Demonstration activation screen request license")

        _ValidateCommand = New ActionCommand(AddressOf FireValidation,
            True,
            "LorviLin Demonstration activation screen validate")

        ' Wrapped in a lambda so the command runs the whole request flow, including its own
        ' exception handling.
        _ActivationRequestCommand = New ActionCommand(Sub() TrySendActivationRequest(),
            True,
            "Activation screen: send activation request")

        _BackToLoginCommand = New ActionCommand(AddressOf BackToLogin,
            True,
            "Activation screen: back to login")

        ActivationStatus = ActivationStatuses.EnterYourEmail

        _phonyEmailActivation = New PhonyEmailActivation()
        ' Runs last, after the phony email helper exists, because it reads that helper and
        ' EmailOrLicenseInput.
        HandlePhonyEmailActivationIfEnabled()
    End Sub

    Private Sub HandlePhonyEmailActivationIfEnabled()
        ' A given email always wins. The phony activation email is used only when the input is
        ' empty and the feature is enabled.
        If Not String.IsNullOrEmpty(EmailOrLicenseInput) OrElse Not _phonyEmailActivation.IsEnabled() Then
            Return
        End If

        EmailOrLicenseInput = _phonyEmailActivation.TryGetActivationEmail()
    End Sub

    Private Sub FireValidation()
        ' ValidateAsync is started without awaiting, so the command returns at once while
        ' ValidationRunning stays True until activation finishes.
        ValidateAsync().FireAndForget(Nothing)
    End Sub

    ''' <summary>
    ''' This has a side effect: a ServerFailure with an empty message sets _serverConnectionFailed,
    ''' which only ValidateAsync resets. Otherwise the server's own message is returned, which may
    ''' be empty on success.
    ''' </summary>
    Private Function GetMessage(ByVal result As LicensingRequestResult) As String
        If (result.UpdateLicenseStatus = UpdateLicenseStatus.ServerFailure AndAlso
            String.IsNullOrEmpty(result.Message)) Then
            _serverConnectionFailed = True
            Return Messages.Instance.Licensing.ContactLorviLinServerFailed
        ElseIf (result.UpdateLicenseStatus = UpdateLicenseStatus.Revoked AndAlso IsFirstActivation) Then
            'Instead of telling the user that his code in wrong, we simplify the workflow by telling him that his email was not found and that he needs to request an activation request.
            Return Messages.Instance.Onboarding.ActivationWindow.InvalidEmailOrLicenseCode
        End If

        Return result.Message
    End Function

    Private Sub ActivateWithUserInputLicenseCode()
        ' The license-code path is synchronous and shared. On failure the status returns to
        ' EnterYourEmail rather than EnterYourEmailFail, and a generic enter-valid-input message
        ' is shown instead of any server text.
        Dim isSuccess As Boolean = ActivationController.ActivateLorviLin(EmailOrLicenseInput)
        If Not isSuccess Then
            ActivationStatus = ActivationStatuses.EnterYourEmail
        End If

        RaiseSuccessOrUpdateError(isSuccess,
            Messages.Instance.Onboarding.ActivationWindow.EnterValidInputMessage)
    End Sub

    ''' <summary>
    ''' Success closes the window. Failure leaves it open and shows the given message.
    ''' </summary>
    Private Sub RaiseSuccessOrUpdateError(ByVal isSuccess As Boolean, ByVal errorMessage As String)
        If (isSuccess) Then
            CloseWindow()
        Else
            UpdateErrorInformation(errorMessage)
        End If
    End Sub

    Private Sub CloseWindow()
        ShouldBeClosed = True
    End Sub

    Private Sub UpdateErrorInformation(ByVal message As String)
        ActivationErrorMessage = message
        DisplayActivationErrorMessage = True
        ' Both derived properties are re-notified here because the server-failure flag they depend
        ' on has no notification of its own.
        NotifyPropertyChanged(NameOf(CannotGetALicenseCode))
        NotifyPropertyChanged(NameOf(ServerConnectionFailedAndNotPhonyEmail))
    End Sub

    Private Sub BackToLogin()
        ' This undoes the coworker step. The error is hidden but its text is kept, and it will be
        ' overwritten on the next failure.
        ActivationStatus = ActivationStatuses.EnterYourEmail
        CoworkerEmailInput = Nothing
        DisplayActivationErrorMessage = False
        Title = _initialTitle
        Subtitle = _initialSubtitle

        NotifyPropertyChanged(NameOf(CoworkerEmailInput))
    End Sub

    Private Sub TrySendActivationRequest()
        ' An invalid email is reported inline without raising BeforeSendActivationRequest or
        ' setting the busy flag.
        If Not CommonTools.StringIsValidEmailAddress(EmailOrLicenseInput) Then
            UpdateErrorInformation(Messages.Instance.Onboarding.ActivationWindow.EnterValidInputMessage)
            Return
        End If

        IsRequestBeingProcessed = True

        RaiseEvent BeforeSendActivationRequest()

        ' Exceptions from the send are logged as warnings and swallowed, and Finally always clears
        ' the busy flag, so a thrown error leaves the screen usable with no error message.
        Try
            SendActivationRequest()
        Catch ex As Exception
            Log.Warning("Error: " & ex.Message)
        Finally
            IsRequestBeingProcessed = False
        End Try
    End Sub

    Private Sub SendActivationRequest()
        ' CoworkerEmailInput is Nothing on a first attempt. The server can answer CoworkerIsEmpty,
        ' which leads to the coworker step.
        Dim response As ServerRequestResponse = _activationController.SendActivationRequest(EmailOrLicenseInput, CoworkerEmailInput)

        ' On success the action is tracked and a modal success dialog is shown, and only after it
        ' is dismissed is the activation window asked to close.
        If response.IsSuccess Then
            StatsTracker.TrackSingleAction(LorviLinActions.SendRequestActivationLicense)
            ShowSuccessWindow()
            CloseWindow()
            Return
        End If

        ' The error type is read from the raw response content, so the branch taken depends wholly
        ' on what the interpreter recognises.
        Dim errorType As ActivationErrorTypes = ServerActivationErrorInterpreter.GetServerErrorType(response.ResponseContent)

        HandleServerErrorType(errorType)
    End Sub

    Private Sub HandleServerErrorType(errorType As ActivationErrorTypes)
        ' Five error types are handled. Any other value changes nothing on screen and only ends
        ' the busy state in the caller.
        Select Case errorType
            ' Moves to the coworker step and swaps in the request title and subtitle, which
            ' BackToLogin later restores from the initial copies.
            Case ActivationErrorTypes.CoworkerIsEmpty
                RaiseEvent RetryActivationRequest()
                LogActivationRequestFailed("Coworker email needed for this activation.")
                ActivationStatus = ActivationStatuses.EnterCoworkerEmail
                DisplayActivationErrorMessage = False

                Title = Messages.Instance.Onboarding.ActivationWindow.ActivationRequest
                Subtitle = Messages.Instance.Onboarding.ActivationWindow.CoworkerEmail

            ' Stays on the coworker step and shows the error inline so the user can correct the
            ' coworker email and resend.
            Case ActivationErrorTypes.CoworkerNotFound
                RaiseEvent RetryActivationRequest()
                LogActivationRequestFailed("Coworker not found")
                DisplayActivationErrorMessage = True
                ActivationErrorMessage =
                    Messages.Instance.Onboarding.ActivationWindow.InvalidCoworkerError

            ' NoAccount and NoMailSent share one dialog whose button closes the activation window.
            Case ActivationErrorTypes.NoAccount
                LogActivationRequestFailed("No account found with this client code")
                DisplayProblemSendingRequestErrorMessage()

            Case ActivationErrorTypes.NoAdmin
                LogActivationRequestFailed("No admin found for this account")
                DisplayNoAdminErrorMessage()

            Case ActivationErrorTypes.NoMailSent
                LogActivationRequestFailed("No mail sent")
                DisplayProblemSendingRequestErrorMessage()
        End Select
    End Sub

    Private Shared Sub LogActivationRequestFailed(ByVal errorMessage As String)
        Log.Info("Activation Request failed: " & errorMessage)
    End Sub

    Private Sub DisplayNoAdminErrorMessage()
        ' The description is formatted with the coworker email, which is Nothing unless the
        ' coworker step was reached. The dialog's action raises RetryActivationRequest.
        Dim noAdminErrorViewModel As New ErrorWithActionAndContactSupportViewModel(
            Messages.Instance.Onboarding.ActivationWindow.RequestCouldNotBeSent,
            String.Format(Messages.Instance.Onboarding.ActivationWindow.RequestCouldNotBeSentDescription,
                          CoworkerEmailInput),
            Sub()
                RaiseEvent RetryActivationRequest()
            End Sub,
            Messages.Common2.Retry)

        Dim noAdminErrorWindow As New ErrorWindow(noAdminErrorViewModel)

        noAdminErrorWindow.SaferShowDialogWithOwner()
    End Sub

    Private Sub DisplayProblemSendingRequestErrorMessage()
        Dim noAdminErrorViewModel As New ErrorWithActionAndContactSupportViewModel(
            Messages.Instance.Onboarding.ActivationWindow.RequestCouldNotBeSent,
            Messages.Instance.Onboarding.ActivationWindow.ProblemSendingRequest,
            Sub()
                CloseWindow()
            End Sub,
            Messages.Common2.Close)

        Dim noAdminErrorWindow As New ErrorWindow(noAdminErrorViewModel)

        noAdminErrorWindow.SaferShowDialogWithOwner()
    End Sub

    ''' <summary>
    ''' Shared because it uses no instance state. It shows a modal dialog with an explicit Nothing
    ''' owner.
    ''' </summary>
    Private Shared Sub ShowSuccessWindow()
        Dim successViewModel As New SuccessViewModel(
            Messages.Instance.ServerRequest.RequestSent,
            Messages.Instance.Onboarding.ActivationWindow.RequestSentDescription,
            Messages.Common2.Ok)

        Dim successWindow As New SuccessWindow(successViewModel)

        successWindow.SaferShowDialogWithOwner(Nothing)
    End Sub

    Private Async Function ValidateAsync() As Task
        Try
            ' Clearing the flag first keeps a failure from an earlier attempt from leaking into
            ' this one. Finally clears ValidationRunning even when activation throws.
            _serverConnectionFailed = False
            ValidationRunning = True
            Await ActivateIfInputValidAsync()
        Finally
            ValidationRunning = False
        End Try
    End Function

    Private Async Function ActivateIfInputValidAsync() As Task
        If CommonTools.StringIsValidEmailAddress(EmailOrLicenseInput) Then
            Await ActivateWithUserInputEmailAsync()
        Else
            ActivateWithUserInputLicenseCode()
        End If
    End Function

    ''' <summary>
    ''' Only MessageException is caught here, and its message is shown. Any other exception
    ''' propagates out of ValidateAsync. The status ends as EnterYourEmailFail on failure and
    ''' EnterYourEmail on success.
    ''' </summary>
    Private Async Function ActivateWithUserInputEmailAsync() As Task
        Dim errorMessage As String
        Dim isSuccess As Boolean
        Dim licensingRequestResult As LicensingRequestResult

        Try
            licensingRequestResult = Await _activationController.ActivateWithUserInputEmailAsync(New UserMail(EmailOrLicenseInput, EmailOrigin.FromUser))

            ' GetMessage runs before success is checked, so a message-less server failure sets the
            ' flag that CannotGetALicenseCode reports.
            errorMessage = GetMessage(licensingRequestResult)
            isSuccess = licensingRequestResult.IsSuccess

            If (isSuccess) Then
                Log.Info("Addin Startup: get prepared to track stats")
                ' On success, stats tracking starts with a factory for the current user info and a
                ' callback that records today as the last used date.
                StatsTracker.SignalSessionStart(Function() UserInfo.GetCurrentInstance(),
                                                Sub()
                                                    SystemState.Instance.LastUsedDate = DateTime.Today
                                                End Sub)
            End If
        Catch ex As MessageException
            errorMessage = ex.Message
            isSuccess = False
        End Try

        If (isSuccess = False) Then
            ActivationStatus = ActivationStatuses.EnterYourEmailFail
        Else
            ActivationStatus = ActivationStatuses.EnterYourEmail
        End If

        RaiseSuccessOrUpdateError(isSuccess, errorMessage)
    End Function
End Class

End Namespace
