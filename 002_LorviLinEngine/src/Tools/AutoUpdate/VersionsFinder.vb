' Fetches the list of published auto-updates from the server and relates each version to the
' certificate thumbprints carried by its update files. GetUpdatesAsync builds an authenticated
' client, downloads the JSON list and deserializes it, and both public methods start from that
' list. GetVersionsToCertificateMap groups updates by version and collects their thumbprints.
' GetVersionsCompatibleWithInstalledCertificates ranks each version's files by the expiry order of
' their installed certificate and keeps one file per version. Thumbprints come from the update
' file names, with a fixed fallback when a name carries none.
Imports System.Runtime.CompilerServices
Imports System.Text.RegularExpressions
Imports Newtonsoft.Json
Imports LorviLin.Common
Imports LorviLin.Common.Config
Imports LorviLin.Common.FileOrFolder
Imports LorviLin.Common.Logging
Imports LorviLin.Common.Network.WebRequest
Imports LorviLin.Engine.IntegratorTools.Service
Imports LorviLin.Engine.Tools.AutoUpdate.Certificates
Imports LorviLin.Engine.Tools.AutoUpdate.WebUpdate
Imports LorviLin.Engine.Tools.NinjectHelpers

Namespace Tools.AutoUpdate
    Public Class VersionsFinder

        ''' <summary>
        ''' The first constant is the value GetCertificateThumbprint falls back to when a file name
        ''' holds no thumbprint.
        ''' </summary>
        Public Const CertificateValidUntil2023 As String = "AF9AD9F32C3FE0227E0DDFBFD36E7C7F5AAF321A"
        Public Const CertificateValidUntil2025 As String = "17F5438CA47549AE75935C776A23493142344089"

        Private Shared Function CertificateIsInstalled(autoupdate As WebUpdate.WebUpdate, installedThumbprintsByAscendingExpirationOrder As List(Of String)) As Boolean
            Return PreferedVersionByExpiryDate(autoupdate, installedThumbprintsByAscendingExpirationOrder) >= 0
        End Function

        ''' <summary>
        ''' Returns the position of the update's thumbprint in the list ordered by ascending expiry,
        ''' or -1 if it is not installed. For a list [A, B], a file signed with B scores 1, A scores
        ''' 0 and an unknown thumbprint scores -1. Both sides are upper-cased so the match ignores
        ''' case.
        ''' </summary>
        Private Shared Function PreferedVersionByExpiryDate(autoupdate As WebUpdate.WebUpdate, installedThumbprintsByAscendingExpirationOrder As List(Of String)) As Integer
            Dim autoUpdateCertificateThumbprint = GetCertificateThumbprint(autoupdate).ToUpper()

            Return installedThumbprintsByAscendingExpirationOrder.IndexOf(autoUpdateCertificateThumbprint)
        End Function

        ''' <summary>
        ''' Since update files include their certificate thumbprint, we use that information
        ''' to extract the certificate thumbprint. Any updates without such certificate thumbprint in the file name
        ''' are assumed to be signed with the 2023 expiring certificate
        ''' </summary>
        Public Shared Function GetCertificateThumbprint(autoupdate As WebUpdate.WebUpdate) As String
            ' The greedy prefix makes the thumbprint the word characters after the last hyphen
            ' before ".zip". For example, "pkg-1.2-ABC.zip" yields "ABC".
            Dim m = Regex.Match(autoupdate.UpdateFilePathOrUrl, "^.*-(?<thumbprint>\w*)\.zip$")
            If m.Success Then
                Return m.Groups("thumbprint").Value
            Else
                ' Support for auto updates not signed with a certificate that includes thumbprint
                ' is valid until 2023
                Return CertificateValidUntil2023
            End If
        End Function

        Private Shared Function TryDeserialize(json As String) As List(Of WebUpdate.WebUpdate)
            Try
                Return JsonConvert.DeserializeObject(Of List(Of WebUpdate.WebUpdate))(json)
            Catch e As Exception
                Log.Fatal($"Unable to deserialize JSON: {json}", e)
                Return New List(Of WebUpdate.WebUpdate)
            End Try
        End Function

        <DebuggerStepThrough()>
        Public Async Function GetVersionsToCertificateMap() As Task(Of Dictionary(Of String, String()))
            Dim updates = Await GetUpdatesAsync()
            ' Keys are version strings. Values hold the distinct thumbprints of all files
            ' published for that version.
            Return If(updates Is Nothing, Nothing, updates _
             .GroupBy(Function(u) u.Version) _
             .ToDictionary(Function(grouping) grouping.Key.ToString(), _
              Function(grouping) grouping.Select(AddressOf GetCertificateThumbprint) _
               .Distinct.ToArray))
        End Function

        ''' <summary>
        ''' Get all versions which
        ''' - are compatible with installed certificates
        ''' - are preferred among all compatible versions,
        '''   which means updates signed with the latest expiring certificate
        ''' </summary>
        <DebuggerStepThrough()>
        Public Async Function GetVersionsCompatibleWithInstalledCertificates() As Task(Of Dictionary(Of String, IFile))
            Dim updates = Await GetUpdatesAsync()
            If updates Is Nothing Then Return Nothing

            ' The certificate finder is resolved from the shared Ninject kernel on each call.
            Dim certificateFinder = NinjectKernel.Get(Of IAutoUpdateCertificateFinder)()
            Dim thumbprintsByAscendingExpDate = New List(Of String)

            ' Ascending expiry order means a later-expiring certificate gets a higher index, which
            ' PreferedVersionByExpiryDate uses as its score.
            thumbprintsByAscendingExpDate.AddRange(certificateFinder.GetCertificates. _
                                                       OrderBy(Function(cert) cert.ExpiryDate). _
                                                       Select(Function(cert) cert.Thumbprint.ToUpper()))

            ' The best-scoring file of each version is picked first, and then versions whose best
            ' file has no installed certificate are dropped. This order works because if any file
            ' in a group is installed, the top-ranked one is too.
            Return updates _
                .GroupBy(Function(u) u.Version) _
                .Select(Function(grouping) grouping.OrderByDescending(Function(u) PreferedVersionByExpiryDate(u, thumbprintsByAscendingExpDate)).First) _
                .Where(Function(u) CertificateIsInstalled(u, thumbprintsByAscendingExpDate)) _
                .ToDictionary(Function(update) update.Version.ToString(), Function(update) update.UpdateFile)
        End Function

        <DebuggerStepThrough()>
        Private Shared Async Function GetUpdatesAsync() As Task(Of List(Of WebUpdate.WebUpdate))
            ' A new token and client are obtained on every call.
            Dim httpClient = Await BuildWebRequestAsync()
            If httpClient Is Nothing Then Return Nothing

            Dim json = Await DoGetRequestAndReadResponseAsync(httpClient, EndPoints.AllVersionsEndPoint())
            ' A failed request returns Nothing from DoGetRequestAndReadResponseAsync, so it ends
            ' here as an exception after being logged.
            If (String.IsNullOrWhiteSpace(json)) Then Throw New Exception("Response from server is empty")

            Return TryDeserialize(json)
        End Function

        Private Shared Async Function BuildWebRequestAsync() As Task(Of HttpClientWrapper)
            Dim bearerToken As String = Await New AuthenticationService().GetAuthenticationTokenAsync("https://vendor.example/integrator-tools")

            Dim httpClient = New HttpClientWrapper()
            httpClient.BearerToken = bearerToken

            Return httpClient
        End Function

        Private Shared Async Function DoGetRequestAndReadResponseAsync(httpClient As IHttpClientWrapper, allVersionsEndPoint As String) As Task(Of String)
            Dim get_result As String
            Try
                ' Exceptions raised by the wrapper are logged and turned into a Nothing result for
                ' the caller to check.
                get_result = Await httpClient.DoGetRequestAndReadResponseOrThrowAsync(allVersionsEndPoint, Nothing)

            Catch exception As Exception
                Log.Fatal("Request failed", exception)
                Return Nothing
            End Try

            Return get_result
        End Function
    End Class
End Namespace
