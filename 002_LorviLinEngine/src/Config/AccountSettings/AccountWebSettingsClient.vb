' Fetches one account's settings from a web endpoint. The constructor builds the URL from the
' client code and the AES-encrypted mail address, and it sets a seven-second timeout on the HTTP
' client. TryGetSettingsAsync then runs one path: GET the body, decrypt it to JSON, deserialize it
' into PersistableSettings and drop empty library roots. Any exception on that path is logged and
' turned into Nothing, so callers never see it thrown.
Imports System.Security.Cryptography
Imports System.Threading.Tasks
Imports Ninject
Imports Tools.Licensing
Imports LorviLin.Common
Imports LorviLin.Common.Config
Imports LorviLin.Common.Logging
Imports LorviLin.Common.Network.WebRequest
Imports LorviLin.Engine.Config.AccountSettings.Settings
Imports LorviLin.Engine.Tools
Imports LorviLin.Engine.Config.ClientSettings

Namespace Config.AccountSettings
    Public Class AccountWebSettingsClient
        Private Shared ReadOnly Timeout As TimeSpan = TimeSpan.FromSeconds(7)
        Private ReadOnly _httpClient As IHttpClientWrapper
        Private ReadOnly _url As String

        Public Sub New(clientCode As String, mailAddress As String)
            'Initialization of HTTP client
            _url = EndPoints.AccountSettingsEndPoint(clientCode, StringEncryption(Of AesManaged).Encrypt(mailAddress))
            ' The HTTP client comes from the shared Ninject kernel, so that kernel must be
            ' configured before this constructor runs.
            _httpClient = NinjectHelpers.NinjectKernel.Get(Of IHttpClientWrapper)()
            _httpClient.SetTimeout(Timeout)
        End Sub

        Friend Async Function TryGetSettingsAsync() As Task(Of PersistableSettings)
            Try
                Dim base64 = Await _httpClient.DoGetRequestAndReadResponseAsync(_url)
                Dim json = StringEncryption(Of AesManaged).Decrypt(base64)
                Dim accountSettings = PersistableSettings.Deserialize(json)
                LibraryV2.Settings.LibraryRootsNormalizer.FilterOutEmptyLibraryRoots(accountSettings.LibraryRoots)

                Return accountSettings

            Catch ex As Exception
                Log.Error("Error while trying to get account settings", ex)
                ' Nothing is the only failure signal callers get.
                Return Nothing
            End Try
        End Function
    End Class
End Namespace
