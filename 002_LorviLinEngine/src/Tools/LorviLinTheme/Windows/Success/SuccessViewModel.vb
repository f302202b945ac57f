' Supplies a success window's title, body and button texts, and a command that closes the window
' handed to it.
Imports System.Windows
Imports System.Windows.Input
Imports LorviLin.Engine.Tools.LorviLinTheme.Commands

Namespace Tools.LorviLinTheme.Windows.Success
Public Class SuccessViewModel
    ''' <summary>
    ''' The command parameter must be the Window itself: another type makes CType throw, and Nothing
    ''' fails at Close.
    ''' </summary>
    Public Property UpdateSuccessfulCommand As ICommand = New ActionCommand(Sub(o As Object) ConfirmSuccess(CType(o, Window)), True, "Success confirm")
    Public Property TitleText As String
    Public Property BodyText As String
    Public Property ButtonText As String

    Public Sub New(titleText As String, bodyText As String, buttonText As String)
        Me.TitleText = titleText
        Me.BodyText = bodyText
        Me.ButtonText = buttonText
    End Sub

    Private Sub ConfirmSuccess(window As Window)
        window.Close()
    End Sub
End Class
End Namespace
