' Immutable pair of system prompt and optional user request, consumed by the request body
' factories.
Namespace PowerPoint.AzureOpenAI.Controller
	Public Class AzureAiInput
		Public ReadOnly Property Prompt As String
		Public ReadOnly Property UserRequest As String

		Public Sub New(prompt As String, userRequest As String)
			Me.Prompt = prompt
			Me.UserRequest = userRequest
		End Sub
	End Class
End Namespace
