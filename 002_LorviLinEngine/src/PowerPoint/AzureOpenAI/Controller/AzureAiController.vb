' Sends one prompt to an Azure OpenAI endpoint and returns the answer text. GetResponseAsync first
' builds the request: the injected factory shapes the JSON body and the injected authentication
' adds headers. It then posts the request, deserializes the reply and hands it to the injected
' extractor delegate. Which model API one controller serves depends on the factory and extractor
' it is given.
Imports System.Net
Imports System.Net.Http
Imports System.Text
Imports System.Threading
Imports Newtonsoft.Json
Imports LorviLin.Common
Imports LorviLin.Common.Authentication
Imports LorviLin.Common.Helpers
Imports LorviLin.Common.Logging
Imports LorviLin.Common.Network.WebRequest
Imports LorviLin.Engine.PowerPoint.AzureOpenAI.Authentication

Namespace PowerPoint.AzureOpenAI.Controller
	Public Class AzureAiController

		Private ReadOnly _buildRequestBodyBodyFactory As IAzureAiRequestBodyFactory
		Private ReadOnly _extractResponseText As Func(Of DTOs.Response.AzureOpenAiResponse, String)
		Private ReadOnly _azureAIAuthentication As IAzureAIAuthentication

		Public Sub New(buildRequestBodyBodyFactory As IAzureAiRequestBodyFactory,
					   extractResponseText As Func(Of DTOs.Response.AzureOpenAiResponse, String),
					   azureAIAuthentication As IAzureAIAuthentication)
			_buildRequestBodyBodyFactory = buildRequestBodyBodyFactory
			_extractResponseText = extractResponseText
			_azureAIAuthentication = azureAIAuthentication
		End Sub

		Public Async Function GetResponseAsync(input As AzureAiInput, url As String, cancellationTokenSource As CancellationTokenSource) As _
			Task(Of String)
			Dim request = Await BuildRequestAsync(url, input)
			' Without a caller-supplied source, a new one is created that nothing else holds, so
			' the request cannot be cancelled from outside.
			Dim text = Await GetAiResponseText(request, If(cancellationTokenSource, New CancellationTokenSource))
			Return text
		End Function

		Private Async Function BuildRequestAsync(url As String, input As AzureAiInput) As Task(Of HttpRequestMessage)

			Dim body As String = JsonConvert.SerializeObject(_buildRequestBodyBodyFactory.Get(url, input))

			Dim request = New HttpRequestMessage(HttpMethod.Post, url)
			' Authentication is awaited here so the headers are in place before the request is
			' sent.
			Await _azureAIAuthentication.AddAuthenticationHeaderAsync(request.Headers)
			request.Content = New StringContent(body, Encoding.UTF8, MimeTypesHelper.GetMimeType(CommonExtensions.Json))
			Return request

		End Function

		Private Async Function GetAiResponseText(request As HttpRequestMessage, cancellationTokenSource As CancellationTokenSource) As Task(Of String)

			' An already cancelled source returns Nothing without opening a connection. Callers
			' must handle Nothing as well as the empty string returned for failures.
			If cancellationTokenSource.IsCancellationRequested Then Return Nothing
			Using client = New HttpClient(HttpClientWrapper.GetClientHandler)

				Using result As HttpResponseMessage = Await client.SendAsync(request, cancellationTokenSource.Token)

					Dim responseContentText As String

					Dim responseCode = result.StatusCode
					If Not result.IsSuccessStatusCode Then

						Log.Error($"Server response ({CType(responseCode, Integer)} - {responseCode}) does not indicate success: {result.ReasonPhrase}")
						Log.Error($"Content is {Await result.Content.ReadAsStringAsync()}")

						' Only a 401 is raised, as an AuthenticationException carrying the
						' authentication's message; any other failure status is logged and returns
						' an empty string.
						If responseCode = HttpStatusCode.Unauthorized Then Throw New AuthenticationException(_azureAIAuthentication.AuthenticationErrorMessage, responseCode.ToString())

						Return ""
					End If

					responseContentText = Await result.Content.ReadAsStringAsync()

					' The whole payload is deserialized into the shared response DTO; the
					' extractor decides which part is the answer text.
					Dim arg As DTOs.Response.AzureOpenAiResponse = JsonConvert.DeserializeObject(Of DTOs.Response.AzureOpenAiResponse)(responseContentText)
					Return _extractResponseText.Invoke(arg)


				End Using
			End Using

		End Function

	End Class
End Namespace
