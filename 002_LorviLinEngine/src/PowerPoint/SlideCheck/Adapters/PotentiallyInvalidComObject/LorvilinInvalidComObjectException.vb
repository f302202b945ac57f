' Wraps a failed call on a COM object, pairing a fixed message with the original exception as its
' inner exception.
Imports System

Namespace PowerPoint.SlideCheck.Adapters.PotentiallyInvalidComObject
	Public Class LorvilinInvalidComObjectException
		Inherits Exception

		Public Const ErrorMessage As String = "Failed to access a member or invoke a method on a Com object"

		Public Sub New(exception As Exception)
			MyBase.New(ErrorMessage, exception)
		End Sub
	End Class
End Namespace
