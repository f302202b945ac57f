' Derives from ChromiumException, so handlers catching ChromiumException also receive this.
Namespace Jsto.Exceptions
Public Class CorruptedBinariesException
    Inherits ChromiumException

    Public Sub New(message As String)
        MyBase.New(message)
    End Sub
End Class
End Namespace
