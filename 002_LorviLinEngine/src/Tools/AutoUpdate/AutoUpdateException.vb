' Auto-update exception carrying a message and its underlying inner exception.
Namespace Tools.AutoUpdate
Public Class AutoUpdateException
    Inherits Exception

    Public Sub New(ByVal message As String, ByVal inner As Exception)
        MyBase.New(message, inner)
    End Sub
End Class
End Namespace
