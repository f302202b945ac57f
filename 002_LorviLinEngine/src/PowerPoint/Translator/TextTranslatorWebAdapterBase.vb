' Sends a batch of strings to a remote translation web service and returns the parsed
' translations. TranslateAsync turns the texts into form fields with BuildParameters and posts
' them to the URL from BuildUrl, which joins the base address with the translate path and carries
' the authentication key as the query string. CheckResponseStatusCodeAsync then turns any
' non-success status into an exception before the JSON body is deserialized. Language codes and
' the formatting flag are fixed at construction, so one instance always uses the same language
' pair and options. Derived classes supply ApiBaseUrl, which BuildUrl reads on every call.
Imports System.Net.Http
Imports LorviLin.Common.Extensions
Imports LorviLin.Common.Helpers
Imports Newtonsoft.Json
Imports LorviLin.Engine.PowerPoint.Translator.DTO

Namespace PowerPoint.Translator
    Public MustInherit Class TextTranslatorWebAdapterBase
        Implements ITextTranslator
        ''' <summary>
        ''' Not assigned in this class; BuildUrl reads it at request time, so a derived constructor
        ''' can set it after the base constructor has run.
        ''' </summary>
        Protected ApiBaseUrl As String
        Private Const TranslatePath As String = "translate"
        Private ReadOnly _authenticationKey As String
        Private ReadOnly _sourceLanguageCode As String
        Private ReadOnly _targetLanguageCode As String
        Private ReadOnly _preserveFormatting As Boolean
        ''' <summary>
        ''' No code here assigns it, so it stays None; it is only passed to PostAsync.
        ''' </summary>
        Private ReadOnly _cancellationToken As Threading.CancellationToken = Threading.CancellationToken.None

        Protected Sub New(authenticationKey As String, sourceLanguage As Languages, targetLanguage As Languages,
                          preserveFormatting As Boolean)
            _authenticationKey = authenticationKey
            ' Enum values become the service's language codes through GetDescription; a blank
            ' source code is later left out of the request entirely.
            _sourceLanguageCode = sourceLanguage.GetDescription()
            _targetLanguageCode = targetLanguage.GetDescription()
            _preserveFormatting = preserveFormatting
        End Sub

        ''' <summary>
        ''' Each text becomes its own repeated "text" field in input order, so three strings give
        ''' three text entries followed by the option fields.
        ''' </summary>
        Private Function BuildParameters(texts As IEnumerable(Of String)) As List(Of KeyValuePair(Of String, String))
            Dim parameters = New List(Of KeyValuePair(Of String, String))
            For Each text As String In texts
                parameters.Add(New KeyValuePair(Of String, String)("text", text))
            Next
            If Not String.IsNullOrWhiteSpace(_sourceLanguageCode) Then
                parameters.Add(New KeyValuePair(Of String, String)("source_lang", _sourceLanguageCode))
            End If
            parameters.Add(New KeyValuePair(Of String, String)("target_lang", _targetLanguageCode))
            ' The boolean is sent as "1" or "0".
            parameters.Add(New KeyValuePair(Of String, String)("preserve_formatting",
                                                               If(_preserveFormatting, "1", "0")))
            ' Tag handling and outline detection are sent with every request regardless of
            ' constructor arguments.
            parameters.Add(New KeyValuePair(Of String, String)("tag_handling", "xml"))
            parameters.Add(New KeyValuePair(Of String, String)("outline_detection", "0"))
            Return parameters
        End Function

        ''' <summary>
        ''' Rejects a null or blank path, joins it to ApiBaseUrl, and replaces any query already on
        ''' the combined URL with the authentication query.
        ''' </summary>
        Private Function BuildUrl(path As String) As String
            If path Is Nothing Then Throw New ArgumentNullException("path")
            If String.IsNullOrWhiteSpace(path) Then Throw New ArgumentException("The path must not be empty.")

            Dim url As String = PathHelper.Combine(ApiBaseUrl, path)
            Dim urlBuilder = New UriBuilder(url)
            Dim queryString = GetQueryString()
            urlBuilder.Query = queryString
            Return urlBuilder.Uri.ToString()
        End Function

        Private Function GetQueryString() As String
            ' ParseQueryString on an empty string yields an empty collection whose ToString
            ' URL-encodes values, so special characters in the key are escaped.
            Dim result = System.Web.HttpUtility.ParseQueryString(String.Empty)
            result.Add("auth_key", _authenticationKey)
            Return result.ToString()
        End Function

        Public Async Function TranslateAsync(texts As IEnumerable(Of String)) _
            As Task(Of IEnumerable(Of TranslationDTO)) Implements ITextTranslator.TranslateAsync
            ' Materialized once so the sequence is enumerated a single time; empty input returns
            ' an empty list without any network call.
            Dim distinceText = texts.ToList()
            If Not distinceText.Any() Then Return New List(Of TranslationDTO)
            Dim parameters = Me.BuildParameters(distinceText)
            Using body As HttpContent = New FormUrlEncodedContent(parameters)
                Dim client = New HttpClient()
                Dim url As String = Me.BuildUrl(TranslatePath)
                Dim response As HttpResponseMessage =
                        Await client.PostAsync(url, body, _cancellationToken)
                ' Checked before reading the body, so error responses throw instead of being
                ' parsed as translations.
                Await TextTranslatorWebAdapterBase.CheckResponseStatusCodeAsync(response)
                Dim responseJson = Await response.Content.ReadAsStringAsync()
                Dim translationResult = JsonConvert.DeserializeObject(Of TranslationResultDTO)(responseJson)
                Return translationResult.Translations
            End Using
        End Function

        ''' <summary>
        ''' Returns for success codes; otherwise always throws an Exception whose message depends on
        ''' the status. For BadRequest the body is read to include the service's message, and if
        ''' that body is not valid JSON the reader's own error text is used instead. The exception
        ''' thrown inside the Try is not a JsonReaderException, so it passes through the Catch
        ''' unchanged.
        ''' </summary>
        Private Shared Async Function CheckResponseStatusCodeAsync(responseMessage As HttpResponseMessage) As Task
            If responseMessage Is Nothing Then Throw New ArgumentNullException("responseMessage")
            If responseMessage.IsSuccessStatusCode Then Exit Function
            Select Case responseMessage.StatusCode
                Case Net.HttpStatusCode.BadRequest
                    Try
                        Dim serializedError As String = Await responseMessage.Content.ReadAsStringAsync() _
                            .ConfigureAwait(False)
                        Dim errorResult = JsonConvert.DeserializeObject(Of ErrorResultDTO)(serializedError)
                        Throw New Exception($"Bad request. Please check error message and your parameters. {errorResult.Message}")
                    Catch ex As JsonReaderException
                        Throw New Exception($"Bad request. Please check error message and your parameters. {ex.Message}")
                    End Try
                Case Net.HttpStatusCode.Forbidden
                    Throw New Exception("Authorization failed. Please supply a valid authentication key.")

                Case Net.HttpStatusCode.NotFound
                    Throw New Exception("The requested resource could not be found.")

                Case Net.HttpStatusCode.RequestEntityTooLarge
                    Throw New Exception("The request size exceeds the limit.")

                Case Net.HttpStatusCode.RequestUriTooLong
                    Throw New Exception(
                        "The request URL is too long. You can avoid this error by using a POST request instead of a GET request, and sending the parameters in the HTTP body.")

                ' Codes without a named HttpStatusCode member are matched by casting the integer;
                ' 429 and 529 produce the same message.
                Case CType(429, Net.HttpStatusCode)
                    Throw New Exception("Too many requests. Please wait and resend your request.")
                Case CType(456, Net.HttpStatusCode)
                    Throw New Exception("Quota exceeded. The character limit has been reached.")
                Case Net.HttpStatusCode.ServiceUnavailable
                    Throw New Exception("Resource currently unavailable. Try again later.")
                Case CType(529, Net.HttpStatusCode)
                    Throw New Exception("Too many requests. Please wait and resend your request.")

                Case Net.HttpStatusCode.InternalServerError
                    Throw New Exception("An internal server error occurred.")
                ' Any other failing status gets one generic message, so callers cannot tell such
                ' codes apart by message.
                Case Else
                    Throw New Exception("An unknown error occurred.")
            End Select

        End Function
    End Class

End Namespace
