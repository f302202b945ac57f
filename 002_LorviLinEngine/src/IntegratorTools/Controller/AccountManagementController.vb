' Supplies fixed client and account records for one hard-coded client, and fetches every account
' from the server. GetAccounts first awaits an access token from AuthenticationService and then
' hands it to AccountAndClientService, so the token request must finish before the account query
' starts.
Imports System.Net.Http
Imports System.ServiceProcess
Imports System.Web.UI.WebControls
Imports LorviLin.Common.Logging
Imports LorviLin.Engine.IntegratorTools.Service
Imports LorviLin.Engine.IntegratorTools.ViewModels
Imports LorviLin.Engine.PowerPoint.Customization

Namespace IntegratorTools.Controller
Public Class AccountManagementController

    Private Const PyramidClientCode As String = "UpS00075"
    Private Const PyramidClientId As Integer = 75

    Private Shared Sub LogInfo(message As String)
        Log.Info($"[Integrator Tools] [Customization] {message}")
    End Sub

    ''' <summary>
    ''' The comparison ignores case under the invariant culture, so "ups00075" also matches, and a
    ''' Nothing argument returns False.
    ''' </summary>
    Public Shared Function IsPyramid(clientCode As String) As Boolean
        Return String.Equals(clientCode, PyramidClientCode, StringComparison.InvariantCultureIgnoreCase)
    End Function

    Public Shared Function BlankBranchAccountInfo() As AccountWithBasicInfo
        ' Builds a placeholder account entry by passing -1 and "Blank" alongside the fixed client
        ' id and code.
        Return New AccountWithBasicInfo(PyramidClientId, PyramidClientCode, -1, "Blank")
    End Function

    Public Shared Function PyramidClientInfo() As ClientWithBasicInfo
        Return New ClientWithBasicInfo(PyramidClientId, PyramidClientCode)
    End Function

    Public Shared Async Function GetAccounts() As Task(Of List(Of AccountWithBasicInfo))

        LogInfo($"Calling AuthenticationService")

        Dim accessToken = Await New AuthenticationService().GetAuthenticationTokenAsync("https://slidevendor.example/integrator-tools")

        LogInfo($"Authentication result received")

        LogInfo($"Getting clients and accounts from server")

        Return Await AccountAndClientService.GetAllAccountsAndClientsAsync(accessToken)

    End Function


End Class
End Namespace
