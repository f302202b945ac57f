' Builds the update-service URI and performs the GET request. PrepareUri serializes the UserInfo
' to JSON and encrypts it with AES as Base64. It hands that to the configured endpoint builder
' along with the channel as an integer, the certificate thumbprint and the update-service flag.
' The request runs synchronously and reports failure as Nothing.
Imports LorviLin.Common.Network.WebRequest
Imports LorviLin.Common.Helpers
Imports LorviLin.Common.Logging

Namespace Tools.AutoUpdate.WebUpdate

    Public Class WebUpdateRequester
        Implements IWebUpdateRequester

        ''' <summary>
        ''' getCurrentInstance carries the user info, and tryGetCertificate carries the thumbprint,
        ''' which is Nothing when WebUpdateFinder could not obtain one.
        ''' </summary>
        Public Function DoGetRequestAndReadResponse(updateChannel As UpdateChannel,
                                             getCurrentInstance As UserInfo,
                                             tryGetCertificate As String,
                                             updateServiceInstalled As Boolean) As String _
            Implements IWebUpdateRequester.DoGetRequestAndReadResponse
            Log.Info($"[AutoUpdate] Using channel {updateChannel}")
            Dim requestUri As String = PrepareUri(getCurrentInstance, CInt(updateChannel), tryGetCertificate, updateServiceInstalled)
            Dim client = New HttpClientWrapper()
            Dim encryptedJson As String
            Try
                ' The async HTTP call runs on the thread pool and its result is awaited
                ' synchronously, because this method returns a plain String.
                encryptedJson = AsyncHelper.RunAsyncMethodOnThreadpoolAndGetResult(Async Function() Await client.DoGetRequestAndReadResponseOrThrowAsync(requestUri, Nothing))
            Catch ex As System.Exception
                Log.Fatal($"[AutoUpdate] {NameOf(WebUpdateFinder)}: Request failed", ex)
                encryptedJson = Nothing
            End Try
            Return encryptedJson
        End Function

        Public Shared Function PrepareUri(userInfo As UserInfo, updateChannel As Integer, installedCertificate As String, updateServiceInstalled As Boolean) As String
            Dim encryptedResult As String = WebSerializer.ToEncryptedBase64Json(Of UserInfo, System.Security.Cryptography.AesManaged)(userInfo)
            Dim endPoint As String = LorviLin.Common.Config.EndPoints.UpdateApiEndPoint(encryptedResult, updateChannel, installedCertificate, updateServiceInstalled)
            Return endPoint
        End Function
    End Class
End Namespace
