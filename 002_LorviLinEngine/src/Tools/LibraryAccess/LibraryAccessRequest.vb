' Sends the names of libraries the user cannot reach to the library-access endpoint as a JSON POST
' and reports whether the server accepted it. A LibraryAccessRequestDTO is serialized with
' Newtonsoft, encoded as UTF-8 bytes and streamed through an EncryptedHttpClient that carries
' identity headers from the current UserInfo. On failure the raw response body is returned, which
' ServerLibraryAccessErrorInterpreter.GetServerErrorType can map to an error type.
Imports System.IO
Imports System.Net.Http
Imports System.Text
Imports System.Threading.Tasks
Imports Newtonsoft.Json
Imports LorviLin.Common.Attributes
Imports LorviLin.Common.Config
Imports LorviLin.Common.Network

Namespace Tools.LibraryAccess
    Class LibraryAccessRequest
        Private Shared ReadOnly LibraryAccessRequestTimeout As TimeSpan = TimeSpan.FromMinutes(2)
        Friend Shared Async Function SendLibraryAccessRequestAsync(inaccessibleLibraries As List(Of String)) As Task(Of Licensing.WebRequests.ServerRequestResponse)
            Dim currentUserInfo As UserInfo = UserInfo.GetCurrentInstance()
            Dim request As New LibraryAccessRequestDTO With {
                .InaccessibleLibraries = inaccessibleLibraries
            }
            Dim serializedRequest As String = JsonConvert.SerializeObject(request)
            Dim requestPayloadJson As Byte() = Encoding.UTF8.GetBytes(serializedRequest)
            Using httpClient As New EncryptedHttpClient(EndPoints.TargetEnvironment, LibraryAccessRequestTimeout)
                ' These three default headers identify the setup, machine and user, and must be
                ' added before SendAsync so they go out with the POST.
                httpClient.AddDefaultHeader("SetupCode", currentUserInfo.CodeClient)
                httpClient.AddDefaultHeader("MachineCode", currentUserInfo.CodeMachine)
                httpClient.AddDefaultHeader("UserEmail", currentUserInfo.Mail)
                Using requestPayloadJsonStream As New MemoryStream(requestPayloadJson)
                    Dim responseMessage As HttpResponseMessage = Await httpClient.SendAsync(
                        HttpMethod.Post, New Uri(EndPoints.LibraryAccessEndpoint()), New AesKeyHeaderEncryption, requestPayloadJsonStream, "application/json")
                    ' The body is read only on failure; success yields Nothing here, whereas
                    ' ActivationEndpoint yields an empty string, so callers should test IsSuccess
                    ' rather than the content.
                    Dim responseContent As String = If(responseMessage.IsSuccessStatusCode,
                                                 Nothing,
                                                 Await responseMessage.Content.ReadAsStringAsync())
                    Return New Licensing.WebRequests.ServerRequestResponse() With {
                        .IsSuccess = responseMessage.IsSuccessStatusCode,
                        .ResponseContent = responseContent
                    }
                End Using
            End Using
        End Function
    End Class

    <Serializable>
    <SerializedIn("LibraryAccessRequest", Method.Json, "Exchanged with LorviLin endpoints")>
    Public Class LibraryAccessRequestDTO
        Property InaccessibleLibraries As List(Of String)
    End Class

End Namespace
