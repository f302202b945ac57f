' Posts an activation request to the activation endpoint and wraps the outcome in a
' ServerRequestResponse. The DTO holds the given user and coworker emails plus the current setup's
' client code, is serialized to UTF-8 JSON and sent through EncryptedHttpClient with AES key
' header encryption. Unlike the library-access request, no default headers are added, so the
' client code travels only in the body.
Imports System.IO
Imports System.Net.Http
Imports System.Text
Imports System.Threading.Tasks
Imports Newtonsoft.Json
Imports LorviLin.Common.Attributes
Imports LorviLin.Common.Config
Imports LorviLin.Common.Network

Namespace Tools.Licensing.WebRequests
    <Serializable>
    <SerializedIn("Exchanges with LorviLin endpoints", Method.Json, "")>
    Public Class ActivationRequestDTO
        Property UserEmail As String
        Property ClientCode As String
        Property CoworkerEmail As String
    End Class
    Friend Class ActivationEndpoint
        Private Shared ReadOnly ActivationRequestTimeout As TimeSpan = TimeSpan.FromMinutes(2)
        Friend Shared Async Function SendActivationRequestAsync(userEmail As String, coworkerEmail As String) As Task(Of ServerRequestResponse)
            Dim currentUserInfo As UserInfo = UserInfo.GetCurrentInstance()
            Dim request As New ActivationRequestDTO With {
                .ClientCode = currentUserInfo.CodeClient,
                .UserEmail = userEmail,
                .CoworkerEmail = coworkerEmail
            }
            Dim serializedRequest As String = JsonConvert.SerializeObject(request)
            Dim requestPayloadJson As Byte() = Encoding.UTF8.GetBytes(serializedRequest)
            ' The client gets a two-minute timeout, and both it and the payload stream are
            ' disposed when the method returns.
            Using httpClient As New EncryptedHttpClient(EndPoints.TargetEnvironment, ActivationRequestTimeout)
                Using requestPayloadJsonStream As New MemoryStream(requestPayloadJson)
                    Dim responseMessage As HttpResponseMessage = Await httpClient.SendAsync(
                        HttpMethod.Post, New Uri(EndPoints.ActivationEndpoint()), New AesKeyHeaderEncryption, requestPayloadJsonStream, "application/json")
                    ' Success gives an empty string; failure gives the raw error body for the
                    ' caller to interpret.
                    Dim responseContent As String = If(responseMessage.IsSuccessStatusCode,
                                     "",
                                     Await responseMessage.Content.ReadAsStringAsync())
                    Return New ServerRequestResponse() With {
                        .IsSuccess = responseMessage.IsSuccessStatusCode,
                        .ResponseContent = responseContent
                    }
                End Using
            End Using
        End Function
    End Class
End Namespace
