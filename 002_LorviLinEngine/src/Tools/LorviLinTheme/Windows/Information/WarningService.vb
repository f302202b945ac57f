Imports LorviLin.Common.Language
Imports LorviLin.Engine.Tools.Extensions

Namespace Tools.LorviLinTheme.Windows.Information
    ''' <summary>
    ''' Shows a warning to the user in the information window, with one button to close it.
    ''' </summary>
    Public Class WarningService
        Public Sub DisplayWarningWindow(message As String, title As String)
            Dim viewModel As New InformationViewModel(message, Nothing, Messages.Common2.Ok, False, True, title)
            Call New InformationWindow(viewModel).SaferShowDialogWithOwner(Engine.Instance, message)
        End Sub
    End Class
End Namespace
