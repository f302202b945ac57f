Imports System.IO
Imports System.Net
Imports LorviLin.Common.Logging
Imports LorviLin.Common.Serialization
Imports Xilium.CefGlue

Namespace Jsto.Handlers
    ''' <summary>
    ''' Answers one call of the page to the lorvilin-jsto-com host: the path names the action, the
    ''' request body is its payload. The action goes to the browser's emitter, and the response,
    ''' sent once the action is resolved or rejected, holds its result (200) or the error (500) as
    ''' JSON.
    ''' </summary>
    Public Class ComRequestHandler
        Inherits CefResourceHandler

        Private ReadOnly _emitter As Action(Of JavaScriptAction)
        Private _responseData As Byte()
        Private _status As HttpStatusCode
        Private _bytesRead As Integer

        Public Sub New(emitter As Action(Of JavaScriptAction))
            _emitter = emitter
        End Sub

        Protected Overrides Function ProcessRequest(request As CefRequest, callback As CefCallback) As Boolean
            Dim type = Uri.UnescapeDataString(New Uri(request.Url).AbsolutePath.TrimStart("/"c))
            Dim action = New JavaScriptAction(type, ReadPayload(request))
            action.Done.ContinueWith(Sub(done)
                                         SetResponse(done)
                                         callback.[Continue]()
                                     End Sub)
            Try
                _emitter(action)
            Catch ex As Exception
                Log.Error($"JavaScript action {type} failed", ex)
                action.Reject(ex)
            End Try
            Return True
        End Function

        Private Shared Function ReadPayload(request As CefRequest) As String
            If request.PostData Is Nothing Then Return Nothing
            Dim bytes = request.PostData.GetElements().SelectMany(Function(element) element.GetBytes()).ToArray()
            Return System.Text.Encoding.UTF8.GetString(bytes)
        End Function

        Private Sub SetResponse(done As Task(Of Object))
            Dim response As Object
            If done.IsFaulted Then
                _status = HttpStatusCode.InternalServerError
                response = done.Exception.InnerException
            Else
                _status = HttpStatusCode.OK
                response = done.Result
            End If
            _responseData = System.Text.Encoding.UTF8.GetBytes(JavaScriptSerializer.SerializeToJavaScriptJson(response))
        End Sub

        Protected Overrides Sub GetResponseHeaders(response As CefResponse, ByRef responseLength As Long, ByRef redirectUrl As String)
            response.Status = CInt(_status)
            responseLength = _responseData.Length
            Dim headers = New Specialized.NameValueCollection()
            headers.Add("content-type", "application/json; charset=utf-8")
            headers.Add("content-length", responseLength.ToString())
            headers.Add("Access-Control-Allow-Origin", "*")
            response.SetHeaderMap(headers)
            redirectUrl = Nothing
        End Sub

        Protected Overrides Function ReadResponse(response As Stream, bytesToRead As Integer, ByRef bytesRead As Integer, callback As CefCallback) As Boolean
            If bytesToRead = 0 OrElse _bytesRead >= _responseData.Length Then
                bytesRead = 0
                Return False
            End If
            Dim bytesToCopy As Integer = Math.Min(bytesToRead, _responseData.Length - _bytesRead)
            response.Write(_responseData, _bytesRead, bytesToCopy)
            _bytesRead += bytesToCopy
            bytesRead = bytesToCopy
            Return True
        End Function

        Protected Overrides Sub Cancel()
        End Sub
    End Class
End Namespace
