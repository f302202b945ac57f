' Backs an information or warning window. It holds the body text, an optional icon resource name,
' the button text, checkbox and warning flags, and the title. It also provides a close command
' that closes the Window passed as its parameter.
Imports System.Windows
Imports System.Windows.Input
Imports LorviLin.Common
Imports LorviLin.Common.Language
Imports LorviLin.Engine.Tools.LorviLinTheme.Commands

Namespace Tools.LorviLinTheme.Windows.Information

    Public Class InformationViewModel
        Public Property CloseCommand As ICommand

        Public Property DoNotDisplayAgain As Boolean
        Public Property BodyText As String
        Public Property BodyIconName As String
        ''' <summary>
        ''' True whenever an icon name was given. Nothing means the window has no icon.
        ''' </summary>
        Public ReadOnly Property HasBodyIcon As Boolean
            Get
                Return BodyIconName IsNot Nothing
            End Get
        End Property
        Public Property ButtonText As String
        Public Property ShowCheckbox As Boolean
        Public Property IsWarning As Boolean
        Public Property WindowTitle As String

        Public Sub New(bodyText As String, bodyIconName As String, buttonText As String, Optional showCheckBox As Boolean = True, Optional isWarning As Boolean = False, Optional windowTitle As String = Nothing)
            ' The lambda casts the command parameter to Window, so binding any other object makes
            ' the command throw.
            CloseCommand = New ActionCommand(Sub(o) CloseWindow(DirectCast(o, Window)), True, "Close window")
            Me.BodyText = bodyText
            Me.BodyIconName = bodyIconName
            Me.ButtonText = buttonText
            Me.ShowCheckbox = showCheckBox
            Me.IsWarning = isWarning
            ' When no title is passed, the warning title from the SourceFinderWindow messages is
            ' used.
            Me.WindowTitle = If(windowTitle, [Messages].SourceFinderWindow.WarningTitle)
        End Sub

        Private Shared Sub CloseWindow(window As Window)
            window.Close()
        End Sub

    End Class

End Namespace
