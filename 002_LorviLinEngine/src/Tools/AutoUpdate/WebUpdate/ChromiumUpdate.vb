' Holds an update URL, a status and a confirmation flag, with no behavior.
Namespace Tools.AutoUpdate.WebUpdate
    Public Class ChromiumUpdate
        Public Property Url As String
        Public Property Status As ChromiumUpdateStatus
        Public Property UserShouldConfirm As Boolean
    End Class
End Namespace
