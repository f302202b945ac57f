' Base exception for Chromium failures; CorruptedBinariesException derives from it.
Namespace Jsto.Exceptions
Public Class ChromiumException
    Inherits Exception

    Public Sub New(message As String)
        MyBase.New(message)
    End Sub
End Class
End Namespace
