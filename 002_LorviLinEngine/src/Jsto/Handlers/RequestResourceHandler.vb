Imports System.IO
Imports LorviLin.Common.Logging
Imports Xilium.CefGlue

Namespace Jsto.Handlers
    Public Class RequestResourceHandler
        Inherits CefResourceHandler

        ''' <summary>
        ''' Per-request state: the loaded content and the offset of the next byte to send.
        ''' </summary>
        Private _responseData As Byte()
        Private _bytesRead As Integer
        Private ReadOnly _manager As System.Resources.ResourceManager
        Private ReadOnly _urlsToMatchWithIndex As String()

        Public Sub New()
            _manager = My.Resources.WebComponentFiles.ResourceManager
            _urlsToMatchWithIndex = New String() {"/", "/screenshot"}
        End Sub

        Protected Overrides Function ProcessRequest(request As CefRequest, callback As CefCallback) As Boolean
            ' Only the path is kept, so "/screenshot?id=1" still matches and serves "/index.html".
            Dim requestUri As String = New Uri(request.Url).AbsolutePath
            If _urlsToMatchWithIndex.Contains(requestUri) Then
                requestUri = "/index.html"
            End If
            Try
                ' Resource keys include the leading slash; a missing or non-byte resource gives
                ' Nothing, answered as 404.
                _responseData = GetResponseContent(requestUri)
                callback.[Continue]()
            Catch e As Exception
                Log.Info($"Unable to find file {requestUri} within web component resources", Nothing)
            End Try

            ' True keeps the request with this handler even when no content was found.
            Return True
        End Function

        ''' <summary>
        ''' Overridable so subclasses can supply content without the resource manager.
        ''' </summary>
        Protected Overridable Function GetResponseContent(path As String) As Byte()
            Return TryCast(_manager.GetObject(path), Byte())
        End Function

        Protected Overrides Sub GetResponseHeaders(response As CefResponse, ByRef responseLength As Long, ByRef redirectUrl As String)
            If _responseData Is Nothing Then
                response.Status = 404
                responseLength = 0
            Else
                response.Status = 200
                responseLength = _responseData.Length
            End If

            Dim headers = New Specialized.NameValueCollection()
            headers.Add("content-length", responseLength.ToString())
            headers.Add("connection", "keep-alive")

            response.SetHeaderMap(headers)

            redirectUrl = Nothing
        End Sub

        Protected Overrides Function ReadResponse(response As Stream, bytesToRead As Integer, ByRef bytesRead As Integer, callback As CefCallback) As Boolean
            ' Returning False with zero bytes ends the response once every byte has been sent.
            If bytesToRead = 0 OrElse _bytesRead >= _responseData.Length Then
                bytesRead = 0
                Return False
            End If

            ' Copies only what remains: with 10,000 bytes, 4,096 sent and 8,192 requested, 5,904
            ' are written.
            Dim bytesToCopy As Integer = Math.Min(bytesToRead, _responseData.Length - _bytesRead)
            response.Write(_responseData, _bytesRead, bytesToCopy)
            _bytesRead += bytesToCopy
            bytesRead = bytesToCopy

            Return True
        End Function

        Protected Overrides Function CanGetCookie(cookie As CefCookie) As Boolean
            Return True
        End Function

        Protected Overrides Function CanSetCookie(cookie As CefCookie) As Boolean
            Return True
        End Function

        Protected Overrides Sub Cancel()
        End Sub
    End Class
End Namespace
