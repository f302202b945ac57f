' Holds the window title that the Chromium window binds to.
Namespace Jsto.Wpf
Public Class ChromiumViewModel
    Public Property Title As String

    Public Sub New(title As String)
        Me.Title = title
    End Sub

End Class
End Namespace
