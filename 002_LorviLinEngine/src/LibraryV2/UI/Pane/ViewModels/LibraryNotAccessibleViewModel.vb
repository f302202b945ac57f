' Backs the view shown when libraries cannot be reached, offering to send an access request or to
' mail logs to support. It owns a LibraryAccessRequestHandler built from the injected services.
' Its displayed texts all derive from that handler's RequestSent state. After a successful send,
' it raises change notifications so the message and the button label switch to the sent state.
Imports System.Windows.Input
Imports LorviLin.Common
Imports LorviLin.Common.Language
Imports LorviLin.Common.Wpf
Imports LorviLin.Engine.Config.AccountSettings.EffectiveSettings
Imports LorviLin.Engine.Config.LocalSettings
Imports LorviLin.Engine.LibraryV2.Settings
Imports LorviLin.Engine.PowerPoint.Templates.UI
Imports LorviLin.Engine.Tools.Extensions
Imports LorviLin.Engine.Tools.LorviLinTheme.Commands
Imports LorviLin.Engine.Tools.Debugging

Namespace LibraryV2.UI.Pane.ViewModels
    Public Class LibraryNotAccessibleViewModel
        Inherits NotifyPropertyChangedBase

        ''' <summary>
        ''' Both commands are created by property initializers, which run before the constructor
        ''' body assigns the handler. They only call into the handler when they are executed.
        ''' </summary>
        Public ReadOnly Property SendRequestCommand As ICommand = New ActionCommand(AddressOf SendRequest, False, "ActionCommand")
        Public ReadOnly Property ContactSupportCommand As ICommand = New ActionCommand(AddressOf ContactSupport, False, "ActionCommand")

        Private ReadOnly _effectiveSettings As IEffectiveSettings
        Private ReadOnly _libraryAccessRequestHandler As LibraryAccessRequestHandler

        Public ReadOnly Property RequestSent As Boolean
            Get
                Return _libraryAccessRequestHandler.RequestSent
            End Get
        End Property

        Public ReadOnly Property DetailsMessage As String
            Get
                Return If(RequestSent, Messages.LibraryV2.UI.RequestHasBeenSent, Messages.LibraryV2.UI.TxtCheckLibWithIT)
            End Get
        End Property

        Public ReadOnly Property SendRequestButtonLabel As String
            Get
                ' Once a request has been sent, the label puts the stored send date into the
                ' RequestSentOn message. LastSentLibraryRequestDate is read only in that branch.
                Return If(RequestSent, String.Format(Messages.Instance.ServerRequest.RequestSentOn, _libraryAccessRequestHandler.LastSentLibraryRequestDate), Messages.Instance.ServerRequest.SendRequest)
            End Get
        End Property

        Public ReadOnly Property SupportEmailAddress As String
            Get
                Return _effectiveSettings.SupportMailAddress
            End Get
        End Property

        Public Sub New(libraryRootsController As ILibraryRootsController, systemState As ISystemState, effectiveSettings As IEffectiveSettings, settingsViewModelFactory As SettingsViewModelFactory)
            _effectiveSettings = effectiveSettings
            _libraryAccessRequestHandler = New LibraryAccessRequestHandler(systemState, libraryRootsController, settingsViewModelFactory)
        End Sub

        Private Sub SendRequest()
            _libraryAccessRequestHandler.SendRequest()

            ' Notifications are raised only on success, because a failed send leaves the
            ' timestamp, and so all three values, unchanged.
            If _libraryAccessRequestHandler.IsSuccess Then
                NotifyPropertiesChanged(NameOf(RequestSent), NameOf(DetailsMessage), NameOf(SendRequestButtonLabel))
            End If
        End Sub

        Private Shared Sub ContactSupport()
            MailSender.SendLogToSupport(String.Empty)
        End Sub
    End Class
End Namespace
