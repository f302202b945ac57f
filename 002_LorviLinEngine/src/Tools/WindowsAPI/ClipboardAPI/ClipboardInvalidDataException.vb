' Exception raised for invalid clipboard data, with constructors that pass a message and an inner
' exception to Exception.
Namespace Tools.WindowsAPI.ClipboardAPI

	''' <summary>
	''' Clipboard has been manipulated
	''' </summary>
	Public Class ClipboardInvalidDataException
		Inherits Exception
		Public Sub New()
		End Sub

		Public Sub New(message As String)
			MyBase.New(message)
		End Sub

		Public Sub New(message As String, e As Exception)
			MyBase.New(message, e)
		End Sub
	End Class
End Namespace
