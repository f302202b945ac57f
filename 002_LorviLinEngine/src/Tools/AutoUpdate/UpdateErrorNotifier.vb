' Passes update error details on to the shared themed error notifier.
Imports LorviLin.Common

Namespace Tools.AutoUpdate

Public Class UpdateErrorNotifier

    Public Shared Sub Notify(ByVal details As String)
        LorviLinTheme.Windows.[Error].ErrorNotifier.Notify(details)
    End Sub

End Class
End Namespace
