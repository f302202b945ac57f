' View model for a list of broken text exports, with a command that closes whichever window is
' passed as the command parameter.
Imports System.Collections.Generic
Imports System.Windows.Input
Imports LorviLin.Engine.Tools.LorviLinTheme.Commands

Namespace ImportExcel.HideTextExports
    Public Class BrokenTextExportsViewModel
        Property CloseCommand As ICommand

        ReadOnly Property BrokenLinksReport As List(Of BrokenTextExportViewModel)

        Public Sub New(brokenLinksReport As List(Of BrokenTextExportViewModel))
            ' The command parameter must be a Window, otherwise the cast throws.
            CloseCommand = New ActionCommand(Sub(o) CloseWindow(DirectCast(o, Windows.Window)), True, "Close broken text exports window")
            _BrokenLinksReport = brokenLinksReport
        End Sub

        Private Shared Sub CloseWindow(window As Windows.Window)
            window.Close()
        End Sub

    End Class
End Namespace
