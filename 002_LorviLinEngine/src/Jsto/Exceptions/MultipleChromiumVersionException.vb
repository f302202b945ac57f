' Exception that keeps the causing exception as its inner exception alongside the message.
Namespace Jsto.Exceptions
Public Class MultipleChromiumVersionException
    Inherits Exception

    Public Sub New(message As String, inner As Exception)
        MyBase.New(message, inner)
    End Sub
End Class

End Namespace
