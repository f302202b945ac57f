' Turns the user's prompt text into an image and puts it on the current slide. GenerateAsync
' authenticates and then calls GenerateDalleAsync. That method posts a JSON Payload to the image
' endpoint, takes the first returned item, and saves its image to a temporary PNG through
' DownloadImageAsync. The new picture then goes to the front of the history and into the active
' slide. IsGenerating brackets the whole sequence and, together with Input, decides
' IsGenerateEnabled. StopGenerating cancels the token source created for the current request.
Imports System.IO
Imports System.Net.Http
Imports System.Net.Http.Headers
Imports System.Threading
Imports System.Windows.Input
Imports Microsoft.Office.Interop
Imports Newtonsoft.Json
Imports LorviLin.Common.Extensions
Imports LorviLin.Common.Helpers
Imports LorviLin.Common.Logging
Imports LorviLin.Common.Network
Imports LorviLin.Common.Network.WebRequest
Imports LorviLin.Common.Wpf
Imports LorviLin.Engine.Config
Imports LorviLin.Engine.PowerPoint.AzureOpenAI.Authentication
Imports LorviLin.Engine.PowerPoint.AzureOpenAI.Helpers

Namespace PowerPoint.AzureOpenAI.UI
Public Class ImageGeneratorViewModel
    Inherits NotifyPropertyChangedBase
    Implements IAiContentGeneratorViewModel

    Private Const DallERequestUri As String = "https://imagegen.example/openai/deployments/Dalle3/images/generations?api-version=2023-12-01-preview"

    ReadOnly _authentication As IAzureAIAuthentication
    Dim _cancellationTokenSource As CancellationTokenSource

    Public Property Name As String Implements IAiContentGeneratorViewModel.Name
    Public Property Type As ContentGeneratorTypes Implements IAiContentGeneratorViewModel.Type

    Private _input As String

    Public Property Input As String Implements IAiContentGeneratorViewModel.Input
        Get
            Return _input
        End Get
        Set(value As String)
            _input = value
            ' Also raises IsGenerateEnabled because that value is computed from Input; a bound
            ' control would otherwise keep a stale enabled state.
            NotifyPropertiesChanged("Input", "IsGenerateEnabled")
        End Set
    End Property

    Public ReadOnly Property IsGenerateEnabled As Boolean
        Get
            ' Whitespace-only input such as "   " disables generation, as does a request already
            ' running.
            Return Not String.IsNullOrWhiteSpace(Input) AndAlso
                   Not IsGenerating
        End Get
    End Property

    Private _isGenerating As Boolean

    Public Property IsGenerating As Boolean
        Get
            Return _isGenerating
        End Get
        Set(value As Boolean)
            _isGenerating = value
            NotifyPropertiesChanged("IsGenerating", "IsGenerateEnabled")
        End Set
    End Property

    Public ReadOnly Property GenerateCommand As ICommand

    Public ReadOnly Property StopCommand As ICommand Implements IAiContentGeneratorViewModel.StopCommand

    Public Property DallePictureHistory As ObjectModel.ObservableCollection(Of DallePicture)

    Private Sub StopGenerating()
        ' Null-conditional because no token source exists before the first generation; cancelling
        ' makes the pending send throw, and GenerateAsync logs that.
        _cancellationTokenSource?.Cancel()
        IsGenerating = False
    End Sub

    Private Sub SelectionChangedHandler(selection As Microsoft.Office.Interop.PowerPoint.Selection)
        ' When the setting is off, selection changes leave the typed input untouched.
        If Not LocalSettings.UserSettings.Instance.GetInputFromSelectionEnabled Then Return

        Me.Input = ExtensionsForAIInput.GetInputFromSelection(selection)
    End Sub

    Private Sub Generate()
        ' GenerateAsync catches and logs its own exceptions, so this synchronous entry point does
        ' not await it.
        GenerateAsync().FireAndForget()
    End Sub

    Private Async Function GenerateAsync() As Task
        Try
            IsGenerating = True
            ' If authentication does not succeed, nothing is generated and nothing is logged, but
            ' the Finally still clears IsGenerating.
            Await _authentication.AuthenticateAsync
            If _authentication.IsAuthenticated Then
                Await GenerateDalleAsync()
            End If

        Catch ex As Exception
            Log.Error("There was an error generating the image", ex)
        Finally
            ' Runs after success, failure, cancellation or a skipped generation, so generation is
            ' re-enabled in every case.
            IsGenerating = False
        End Try
    End Function

    Private Async Function GenerateDalleAsync() As Task
        ' A new source per request means a stop affects only the request in flight.
        _cancellationTokenSource = New CancellationTokenSource()
        Dim token = _cancellationTokenSource.Token

        ' Captured before any await, so edits to Input during the request change neither the
        ' prompt sent nor the one stored in history.
        Dim inputText = Input
        Dim request = New HttpRequestMessage(HttpMethod.Post, DallERequestUri)
        Await _authentication.AddAuthenticationHeaderAsync(request.Headers)
        Dim payload = New Payload(inputText, 1, "1024x1024", "standard", "vivid")

        Dim serializedPayload = JsonConvert.SerializeObject(payload)
        request.Content = New StringContent(serializedPayload, System.Text.Encoding.UTF8, MimeTypesHelper.GetMimeType(CommonExtensions.Json))

        Using client As HttpClient = New HttpClient(WebRequest.HttpClientWrapper.GetClientHandler())
            Using response As HttpResponseMessage = Await client.SendAsync(request, token)
                Dim statusCode = response.StatusCode
                If Not response.IsSuccessStatusCode Then
                    Log.Error($"Server response ({Convert.ToInt32(statusCode)} - {statusCode}) does not indicate success: {response.ReasonPhrase}")
                    ' A failed status ends the request with only a log entry; no picture is added
                    ' or inserted.
                    Return
                End If

                Dim rawResponse = Await response.Content.ReadAsStringAsync()
                Dim dalleResponse = JsonConvert.DeserializeObject(Of DalleResponse)(rawResponse)
                ' First throws if the response has no items, and GenerateAsync's catch logs that.
                Dim dalleData = dalleResponse.Data.First()

                Dim fullPath = Await DownloadImageAsync(dalleData)
                Dim dallePicture = New DallePicture(fullPath, inputText, dalleData.RevisedPrompt)
                ' Index 0 keeps the history ordered newest first.
                DallePictureHistory.Insert(0, dallePicture)
                dallePicture.InsertInActiveSlide()
            End Using
        End Using
    End Function

    Private Shared Async Function DownloadImageAsync(data As DalleData) As Task(Of String)
        ' A new GUID per file name keeps successive images in the temp folder from overwriting
        ' each other.
        Dim fullPath = IO.Path.Combine(IO.Path.GetTempPath, Guid.NewGuid.ToString & ".png")

        Using client As New HttpClient(WebRequest.HttpClientWrapper.GetClientHandler())
            ' The download receives no cancellation token, so stopping does not interrupt it.
            Using response As HttpResponseMessage = Await client.GetAsync(data.Url)
                    Using contentStream As Stream = Await response.Content.ReadAsStreamAsync()
                        Using fileStream As FileStream = File.Create(fullPath)
                            contentStream.CopyTo(fileStream)
                        End Using
                    End Using
                End Using
            End Using

        Return fullPath
    End Function

End Class
End Namespace
