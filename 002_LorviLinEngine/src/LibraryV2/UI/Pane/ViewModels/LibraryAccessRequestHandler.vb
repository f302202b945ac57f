' Sends a request for access to the user's libraries and turns the server's answer into log
' entries, error dialogs and a stored timestamp. SendRequest runs the network call inside a modal
' wait window and then branches to HandleSuccess or HandleError; callers read IsSuccess
' afterwards. A successful send records the UTC time in the system state, and RequestSent uses
' that time to report a pending request for two days. Some error categories show dialogs whose
' actions open the library settings or retry the whole send.
Imports LorviLin.Common
Imports LorviLin.Common.Language
Imports LorviLin.Common.Logging
Imports LorviLin.Engine.Config.LocalSettings
Imports LorviLin.Engine.LibraryV2.Settings
Imports LorviLin.Engine.LibraryV2.Suggestions
Imports LorviLin.Engine.PowerPoint.Templates.UI
Imports LorviLin.Engine.Settings.ViewModels
Imports LorviLin.Engine.Tools.Extensions
Imports LorviLin.Engine.Tools.Licensing.WebRequests
Imports LorviLin.Engine.Tools.LibraryAccess
Imports LorviLin.Engine.Tools.LorviLinTheme.Windows.EmptyWaitWindow
Imports LorviLin.Engine.Tools.LorviLinTheme.Windows.Error

Namespace LibraryV2.UI.Pane.ViewModels
    Public Class LibraryAccessRequestHandler

        Private ReadOnly _systemState As ISystemState
        Private ReadOnly _libraryRootsController As ILibraryRootsController
        Private ReadOnly _settingsViewModelFactory As SettingsViewModelFactory

        Private Const RequestLogHeader = "[Library Access Request] "
        ''' <summary>
        ''' Number of days after a successful send during which that request still counts as
        ''' pending.
        ''' </summary>
        Private Const DaysBetweenRequests = 2

        Public Property IsSuccess As Boolean

        Public ReadOnly Property RequestSent As Boolean
            Get
                ' Example: a request sent at noon UTC on day 1 reports True until noon UTC on day
                ' 3, and False after that.
                Return _systemState.LastLibraryAccessRequestSent.HasValue AndAlso _systemState.LastLibraryAccessRequestSent.Value.AddDays(DaysBetweenRequests) > Date.UtcNow
            End Get
        End Property

        Public ReadOnly Property LastSentLibraryRequestDate As String
            Get
                Return _systemState.LastLibraryAccessRequestSent.Value.ToShortDateString
            End Get
        End Property

        Public Sub New(systemState As ISystemState, libraryRootsController As ILibraryRootsController, settingsViewModelFactory As SettingsViewModelFactory)
            _systemState = systemState
            _libraryRootsController = libraryRootsController
            _settingsViewModelFactory = settingsViewModelFactory
        End Sub

        Public Sub SendRequest()
            ' This is reset first so that a failed attempt after an earlier success does not leave
            ' IsSuccess True.
            IsSuccess = False
            Dim response As ServerRequestResponse
            Dim waitWindow = New EmptyWaitWindow(New EmptyWaitWindowViewModel(
                                                      Async Function()
                                                          LogInfo("Sending Library Access Request")
                                                          response = Await LibraryAccessRequest.SendLibraryAccessRequestAsync(GetLibraryRootPaths())
                                                      End Function))
            ' The response is read after the dialog returns; the only place it is assigned is the
            ' async lambda given to the wait window.
            waitWindow.SaferShowDialogWithOwner()
            If response.IsSuccess Then
                HandleSuccess()
            Else
                HandleError(response)
            End If
        End Sub

        Private Sub HandleSuccess()
            ' The time is stored in UTC to match the Date.UtcNow comparison in RequestSent.
            _systemState.LastLibraryAccessRequestSent = Date.UtcNow
            LogInfo("Successfully sent library access request")
            IsSuccess = True
        End Sub

        Private Sub HandleError(response As ServerRequestResponse)
            ' The response body is mapped to an error category, and each category logs its message
            ' under the shared header.
            Dim errorType As LibraryAccessErrorTypes = ServerLibraryAccessErrorInterpreter.GetServerErrorType(response.ResponseContent)
            Select Case errorType
                Case LibraryAccessErrorTypes.MismatchingLibraries
                    LogError("One or more libraries were not found among the libraries provided by the admin for this user.")
                    Dim errorToDisplay = New ErrorWithActionViewModel(Messages.Common2.Error, Messages.LibraryV2.UI.LibraryMismatchErrorMessage, AddressOf OpenLibrarySettings, Messages.LibraryV2.UI.OpenSettings)
                    Dim window = New ErrorWindow(errorToDisplay)
                    window.SaferShowDialogWithOwner()
                Case LibraryAccessErrorTypes.NoAdminFound
                    LogError("No IT contact or license administrator found for this account.")
                Case LibraryAccessErrorTypes.NoMailHasBeenSent
                    LogError("No mail has been sent.")
                    Dim requestShouldBeSent = False
                    ' The Retry action only sets a flag, so the new send starts after the error
                    ' dialog has closed. Because that send goes through SendRequest again, the
                    ' same error can bring up the dialog again.
                    Dim errorToDisplay = New ErrorWithActionAndContactSupportViewModel(Messages.Common2.Error, Messages.LibraryV2.UI.EmailNotSentErrorMessage, Sub() requestShouldBeSent = True, Messages.Common2.Retry)
                    Dim window = New ErrorWindow(errorToDisplay)
                    window.SaferShowDialogWithOwner()
                    If requestShouldBeSent Then
                        SendRequest()
                    End If
                Case Else
                    LogError($"Error type not managed: {errorType}. Doing nothing.")
            End Select
        End Sub

        Private Sub OpenLibrarySettings()
            Dim settingsViewModel As SettingsViewModel = _settingsViewModelFactory.Create()
            Engine.Instance.DisplaySettings(settingsViewModel, SettingsTab.Library)
        End Sub

        Private Function GetLibraryRootPaths() As List(Of String)
            ' Suggestion libraries are left out, so only the path strings of the remaining roots
            ' are sent.
            Return _libraryRootsController.GetLibraryRoots().
                Where(Function(libraryRoot) Not libraryRoot.IsSuggestionsLibrary()).
                Select(Function(libraryRoot) libraryRoot.Path.PathAsString).ToList
        End Function

        ''' <summary>
        ''' Each message gets the RequestLogHeader prefix so these log lines can be found together.
        ''' </summary>
        Private Shared Sub LogInfo(message As String)
            Log.Info(RequestLogHeader & message)
        End Sub

        Private Shared Sub LogError(message As String)
            Log.Error(RequestLogHeader & message)
        End Sub
    End Class
End Namespace
