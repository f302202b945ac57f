' Code-behind for a renewal reminder window that shows a title and subtitle and exposes a close
' command.
Imports System.Windows.Input
Imports LorviLin.Engine.Tools.LorviLinTheme.Commands

Namespace Activation.UI.Views

    Public Class RenewalReminder

        Public Property CloseCommand As ICommand

        Friend Sub New(title As String, subtitle As String)
            MyBase.New(Nothing)
            InitializeComponent()
            TitleBlock.Text = title
            SubtitleBlock.Text = subtitle
            ' The command calls the window's own Close. The True argument is passed to
            ' ActionCommand.
            CloseCommand = New ActionCommand(AddressOf Close, True, "Close Renewal Reminder")
            ' The window is its own data context, so the XAML can bind directly to CloseCommand.
            DataContext = Me
        End Sub
    End Class
End Namespace
