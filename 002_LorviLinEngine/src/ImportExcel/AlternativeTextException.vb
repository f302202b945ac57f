' Exception type that carries only a message and adds no behavior of its own.
Namespace ImportExcel
Public Class AlternativeTextException
	Inherits Exception
	Sub New(message As String)
		MyBase.New(message)
	End Sub
End Class
End Namespace
