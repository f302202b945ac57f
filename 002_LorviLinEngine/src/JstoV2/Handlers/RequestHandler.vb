' Intercepts WebView2 requests and answers them asynchronously. Attach registers host filters and
' the event handler. For each request the handler takes a deferral, computes the response, then
' switches to the dispatcher to build the WebView2 response and complete the deferral. Action
' requests take their name from the URI path and their payload from the optional body. A few
' locale actions are answered here, the rest go to the injected action handler, and every outcome
' is serialized to JSON.
Imports System.IO
Imports System.Net
Imports System.Windows.Threading
Imports Microsoft.Web.WebView2.Core
Imports LorviLin.Common.Logging
Imports LorviLin.Common.Language
Imports LorviLin.Common.Extensions
Imports LorviLin.Common.Serialization
Imports LorviLin.Engine.JstoV2.Model
Imports LorviLin.Engine.JstoV2.Exceptions
Imports LorviLin.Engine.JstoV2.Handlers.[Interface]

Namespace JstoV2.Handlers

    ''' <summary>
    ''' Answers two virtual hosts. lorvilin-jsto goes to the resource provider, lorvilin-jsto-com
    ''' goes to action processing, and any other host gets 404.
    ''' </summary>
    Public Class RequestHandler
        Implements IEdgeHandler

        Private ReadOnly _resourceProvider As IResourceProvider
        Private ReadOnly _dispatcher As Dispatcher
        ''' <summary>
        ''' Handles every action not matched by the locale cases, and its result or exception
        ''' becomes the JSON body.
        ''' </summary>
        Private ReadOnly _actionHandler As Func(Of JavaScriptActionDto, Task(Of Object))
        ''' <summary>
        ''' Set only by Attach and read by Detach to unhook the event, so Attach has to run first.
        ''' </summary>
        Private _coreWebView2 As CoreWebView2

        Public Sub New(resourceProvider As IResourceProvider, dispatcher As Dispatcher, actionHandler As Func(Of JavaScriptActionDto, Task(Of Object)))
            _resourceProvider = resourceProvider
            _dispatcher = dispatcher
            _actionHandler = actionHandler
        End Sub

        Public Sub Attach(coreWebView2 As CoreWebView2) Implements IEdgeHandler.Attach
            _coreWebView2 = coreWebView2
            _coreWebView2.Settings.UserAgent = $"LorviLinBrowser/{Engine.Instance.FriendlyName}"
            ' Without these filters WebResourceRequested would not fire for the two hosts, and All
            ' covers every resource context.
            _coreWebView2.AddWebResourceRequestedFilter(String.Format("https://{0}/*", "lorvilin-jsto"), CoreWebView2WebResourceContext.All)
            _coreWebView2.AddWebResourceRequestedFilter(String.Format("https://{0}/*", "lorvilin-jsto-com"), CoreWebView2WebResourceContext.All)
            AddHandler _coreWebView2.WebResourceRequested, AddressOf OnWebResourceRequested
        End Sub

        Private Sub OnWebResourceRequested(sender As Object, args As CoreWebView2WebResourceRequestedEventArgs)
            ' Event handlers can't be awaited, so the async work is started without waiting, and
            ' its deferral keeps the request open until it finishes.
            OnWebResourceRequestedAsync(DirectCast(sender, CoreWebView2), args).FireAndForget(Nothing)
        End Sub

        Public Sub Detach() Implements IEdgeHandler.Detach
            RemoveHandler _coreWebView2.WebResourceRequested, AddressOf OnWebResourceRequested
        End Sub

        Private Async Function OnWebResourceRequestedAsync(webView As CoreWebView2, args As CoreWebView2WebResourceRequestedEventArgs) As Task
            ' The deferral lets the response be set after this handler returns at its first Await,
            ' and it is completed only inside the dispatcher callback.
            Dim deferral = args.GetDeferral()

            Dim requestUri = New Uri(args.Request.Uri)
            Dim response As EdgeRequestResponse
            Try
                ' Only the action branch is awaited, while resource lookups and the 404 for any
                ' other host are produced synchronously.
                response = If(requestUri.Host = "lorvilin-jsto",
                    _resourceProvider.GetResource(args.Request),
                    If(requestUri.Host = "lorvilin-jsto-com",
                        Await ProcessRequest(args.Request),
                        New EdgeRequestResponse With {.StatusCode = 404, .StatusText = "NotFound"}
                       )
                )
            Catch knf As KeyNotFoundException
                ' A KeyNotFoundException from either branch becomes 404 and any other exception
                ' becomes 500, and both carry a CORS header in the header string.
                Log.Info($"=> {args.Request.Method} {args.Request.Uri} : ERROR", Nothing)
                Log.[Error]("An error occurred trying to process this request", knf)
                response = New EdgeRequestResponse With {.StatusCode = 404, .StatusText = "NotFound", .Headers = "Access-Control-Allow-Origin: *"}
            Catch ex As Exception
                Log.Info($"=> {args.Request.Method} {args.Request.Uri} : ERROR", Nothing)
                Log.[Error]("An error occurred trying to process this request", ex)
                response = New EdgeRequestResponse With {.StatusCode = 500, .StatusText = "InternalServerError", .Headers = "Access-Control-Allow-Origin: *"}
            End Try

            ' Invoke runs the callback on the dispatcher's thread and blocks until it returns, so
            ' the WebView2 response is created and assigned there.
            _dispatcher.Invoke(
                Sub()
                    'we must use CreateWebResourceResponse from the environment
                    args.Response = webView.Environment.CreateWebResourceResponse(If(response.Content Is Nothing, Nothing, New MemoryStream(response.Content)), response.StatusCode, response.StatusText, response.Headers)
                    args.Response.Headers.AppendHeader("Access-Control-Allow-Origin", "*")
                    deferral.Complete()
                End Sub
            )
        End Function

        Private Async Function ProcessRequest(request As CoreWebView2WebResourceRequest) As Task(Of EdgeRequestResponse)
            Dim action = New Uri(request.Uri).AbsolutePath.TrimStart("/"c)
            Dim payload As String = Nothing
            ' With no content stream the null-conditional yields Nothing, which If treats as
            ' False, so payload stays Nothing.
            If (request.Content?.Length > 0) Then
                Using reader As StreamReader = New StreamReader(request.Content)
                    payload = Await reader.ReadToEndAsync
                End Using
            End If

            Dim actionDto = New JavaScriptActionDto(action, payload)

            Dim responseObject As Object
            Dim statusCode As HttpStatusCode

            Try
                'For the front-end, we have several actions that are fully treated here
                Select Case action
                    Case "@locale/GET_LOCALE"
                        responseObject = LangManager.LorviLinUICulture.ToString()
                        statusCode = HttpStatusCode.OK
                    Case "@locale/GET_POWERBI_LOCALE"
                        responseObject = Config.LocalSettings.SystemState.Instance.PowerBiLanguage
                        statusCode = HttpStatusCode.OK
                    Case "@locale/SET_POWERBI_LOCALE"
                        ' The decoded string payload is stored, and an empty object is returned as
                        ' the body.
                        Config.LocalSettings.SystemState.Instance.PowerBiLanguage = actionDto.DecodePayload(Of String)()
                        responseObject = New Object()
                        statusCode = HttpStatusCode.OK
                    Case Else
                        ' Awaiting here means a faulted task is caught below, just like a
                        ' synchronous throw.
                        responseObject = Await _actionHandler(actionDto)
                        statusCode = HttpStatusCode.OK
                End Select
            Catch ex As QueryException
                Log.Error("Query exception treating JavaScript action", ex)
                responseObject = ex
                statusCode = HttpStatusCode.InternalServerError
            Catch ex As Exception
                Log.Error("General exception treating JavaScript action", ex)
                responseObject = New QueryException(ex, Nothing)
                statusCode = HttpStatusCode.InternalServerError
            End Try

            Dim result = New EdgeRequestResponse
            ' Success and error bodies are both serialized to JSON and UTF-8 encoded, and
            ' StatusText is the enum name, so 500 gives InternalServerError.
            result.Content = System.Text.Encoding.UTF8.GetBytes(JavaScriptSerializer.SerializeToJavaScriptJson(responseObject))
            result.StatusCode = CInt(statusCode)
            result.StatusText = statusCode.ToString
            Return result
        End Function
    End Class
End Namespace
