' Supplies the bindings for the unmanaged error window: localized title, introduction, header and
' send-button texts, plus the error description passed in. The send command first raises
' SendButtonClicked, which the window uses to close itself, and then hands the description to the
' support mail sender.
Imports System.Windows.Input
Imports LorviLin.Common.Language
Imports LorviLin.Common.Wpf
Imports LorviLin.Engine.Tools.UI

Namespace Tools.UI.Error
    Class UnmanagedErrorViewModel
        Inherits NotifyPropertyChangedBase

        Public ReadOnly Property Title As String
        Public ReadOnly Property IntroductionText As String
        Public ReadOnly Property HeaderErrorDetails As String
        Public ReadOnly Property ContentErrorDetails As String
        Public ReadOnly Property SendButtonText As String

        Public Event SendButtonClicked()
        Public ReadOnly Property SendCommand As ICommand
            Get
                ' A new command is built on each read of this property, and it always targets
                ' SendLogToSupport.
                Return New LorviLinTheme.Commands.ActionCommand(AddressOf SendLogToSupport, True, "Tools error send")
            End Get
        End Property

        Public Sub New(errorDescription As String)
            Title = Messages.UnmanagedErrorWindow.ErrorTitle
            IntroductionText = Messages.UnmanagedErrorWindow.Introduction
            HeaderErrorDetails = Messages.UnmanagedErrorWindow.HeaderErrorDetails
            ContentErrorDetails = errorDescription
            SendButtonText = Messages.UnmanagedErrorWindow.SendButton
        End Sub

        Private Sub SendLogToSupport()
            RaiseEvent SendButtonClicked()
            Debugging.MailSender.SendLogToSupport(ContentErrorDetails)
        End Sub

    End Class
End Namespace
