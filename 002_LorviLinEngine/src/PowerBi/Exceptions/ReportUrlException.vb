' Exception type with constructors for a message and optional inner exception, so the cause is
' kept.
Namespace PowerBi.Exceptions
Public Class ReportUrlException
	Inherits Exception

	Public Sub New(message As String)
		MyBase.New(message)
	End Sub

	Public Sub New(message As String, innerException As Exception)
		MyBase.New(message, innerException)
	End Sub

End Class
End Namespace
