' Shows a modal error window with the given title and empty details, owned by Engine.Instance, and
' also passes the title to the dialog call.
Imports System.Windows
Imports LorviLin.Engine.Tools.Extensions

Namespace Tools.LorviLinTheme.Windows.Error
    Public Class ErrorNotifier
        Public Shared Sub Notify(title As String)
            Dim errorWindow As New ErrorWindow(title, String.Empty)
            errorWindow.SaferShowDialogWithOwner(Engine.Instance, title)
        End Sub
    End Class
End Namespace
