' Calls a setup generation web service: one method posts a setup request, the other reads the
' setup queue status. Both start two token requests, a license token and an OAuth token for the
' integrator tools resource, and await both before any HTTP call. ConfigureAwait(False) keeps
' continuations off the calling context.
Imports System.Threading.Tasks
Imports Newtonsoft.Json
Imports LorviLin.Common.Config
Imports LorviLin.Common.Helpers
Imports LorviLin.Common.Network.WebRequest
Imports LorviLin.Engine.IntegratorTools
Imports LorviLin.Engine.IntegratorTools.Service

Public Class SetupGenerationService
    Public Shared Async Function TriggerSetupGenerationAsync(configuration As SetupConfiguration, customisationInfo As IBasicClientInfo) As Task
        ' Both token requests are started before either is awaited, so they can run at the same
        ' time.
        Dim licenseTask As Task(Of String) = New AuthenticationService().GetAuthenticationTokenAsync("YOUR-LICENSE-RESOURCE-ID")
        Dim tokenTask As Task(Of String) = New AuthenticationService().GetAuthenticationTokenAsync("https://integrator.example/integrator-tools")

        Dim licenseAuthToken = Await licenseTask.ConfigureAwait(False)
        Dim oauthToken = Await tokenTask.ConfigureAwait(False)

        Dim licenseId = ""
        Dim accountId = ""
        ' For an account, only the account id is sent and licenseId stays empty. Any other client
        ' info sends its ClientId as licenseId and leaves accountId empty.
        If TypeOf customisationInfo Is AccountWithBasicInfo Then
            accountId = DirectCast(customisationInfo, AccountWithBasicInfo).AccountId.ToString()
        Else
            licenseId = customisationInfo.ClientId.ToString()
        End If

        ' The license token travels inside the JSON body, while the OAuth token goes in the bearer
        ' header.
        Dim setupGenerationParams = New SetupParametersDTO(configuration, licenseId, accountId, customisationInfo.DefaultBranchName, licenseAuthToken)

        Dim setupGenerationParamsAsJson = JsonConvert.SerializeObject(setupGenerationParams)
        Dim httpClient = New HttpClientWrapper() With {
            .BearerToken = oauthToken
        }
        ' The result is discarded; the OrThrow call is relied on to raise an exception for a
        ' failed request.
        Await httpClient.DoPostRequestAndReadResponseOrThrowAsync(EndPoints.SetupGenerationEndPoint(), MimeTypesHelper.GetMimeType(CommonExtensions.Json), setupGenerationParamsAsJson).ConfigureAwait(False)
    End Function

    Public Shared Async Function GetSetupQueueSize() As Task(Of SetupGenerationStatusDTO)


        Dim licenseTask As Task(Of String) = New AuthenticationService().GetAuthenticationTokenAsync("YOUR-LICENSE-RESOURCE-ID")
        Dim tokenTask As Task(Of String) = New AuthenticationService().GetAuthenticationTokenAsync("https://integrator.example/integrator-tools")

        Dim licenseAuthToken = Await licenseTask.ConfigureAwait(False)
        Dim oauthToken = Await tokenTask.ConfigureAwait(False)
        Dim httpClient = New HttpClientWrapper() With {
            .BearerToken = oauthToken
        }
        ' Here the license token is passed to the endpoint builder instead of a request body, and
        ' the second argument is Nothing.
        Dim setupGenerationStatusDTOAsJson = Await httpClient.DoGetRequestAndReadResponseOrThrowAsync(EndPoints.GetSetupQueueSize(licenseAuthToken), Nothing).ConfigureAwait(False)

        ' A JSON null response deserializes to Nothing, which is returned as is.
        Dim setupGenerationStatus = JsonConvert.DeserializeObject(Of SetupGenerationStatusDTO)(setupGenerationStatusDTOAsJson)

        Return setupGenerationStatus
    End Function
End Class
