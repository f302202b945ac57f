' Sends a user's info to the automatic license update address as a form-encoded POST and turns the
' reply into a LicensingRequestResult. The body is a single strUserInfo field whose value
' WebSerializer builds from the UserInfo, with AesCryptoServiceProvider as the cipher type. The
' reply text is read back through the matching FromEncryptedBase64Json call, so the client and the
' server must use the same scheme.
Imports System.Net.Http
Imports System.Security.Cryptography
Imports System.Threading.Tasks
Imports LorviLin.Common
Imports LorviLin.Common.Config
Imports LorviLin.Common.Helpers
Imports LorviLin.Common.Network.WebRequest

Namespace Tools.Licensing.WebRequests
Public Class UpdateLicenseEndpoint
    Implements IUpdateLicenseEndpoint
    Const UserInfoParameterName As String = "strUserInfo"
    ' https://www.w3.org/International/O-HTTP-charset.en.html
    Public Const ContentType As String = "application/x-www-form-urlencoded"
    ''' <summary>
    ''' Ten-second limit given to each client this class creates.
    ''' </summary>
    Private Shared ReadOnly Timeout As TimeSpan = TimeSpan.FromSeconds(10)

    Public Shared Function ComputeRequestContent(userInfo As UserInfo) As String
        Return $"{UserInfoParameterName}={WebSerializer.ToEncryptedBase64Json(Of UserInfo, AesCryptoServiceProvider)(userInfo)}"
    End Function

    Private Shared Function DeserializeResponse(rawResponse As String) As LicensingRequestResult
        Return WebSerializer.FromEncryptedBase64Json(Of LicensingRequestResult, AesCryptoServiceProvider)(rawResponse)
    End Function

    Public Async Function CreateRequestAndGetResponseAsync(userInfo As UserInfo) As Task(Of LicensingRequestResult) Implements IUpdateLicenseEndpoint.CreateRequestAndGetResponseAsync
        ' A new wrapper is made for each call, so the timeout set on it applies only to this
        ' request.
        Dim client = New HttpClientWrapper
        client.SetTimeout(Timeout)
        Dim requestContent = ComputeRequestContent(userInfo)
        ' The performance log is disposed when the Using block exits, whether the POST and
        ' deserialization succeed or throw.
        Using perfLog = New PerformanceLogging("License web request")
            Dim responseBase64 = Await client.DoPostRequestAndReadResponseAsync(EndPoints.AutomaticUpdateLicenseAddress, ContentType, requestContent)
            Return DeserializeResponse(responseBase64)
        End Using
    End Function
End Class
End Namespace
