' Fetches account and client data from server endpoints with a bearer token. Each public method
' picks an endpoint and passes it to MakeRequestAndGetResponseAsync, which returns the raw
' response body. The body is then deserialized either into a ClientSettingsResponse or into a list
' of accounts. The methods share no state, so they can be called in any order.
Imports System.Threading.Tasks
Imports Newtonsoft.Json
Imports LorviLin.Common.Attributes
Imports LorviLin.Common.Config
Imports LorviLin.Common.Logging
Imports LorviLin.Common.Network.WebRequest
Imports LorviLin.Engine.Config.AccountSettings.Settings
Namespace IntegratorTools.Service
Public Class AccountAndClientService
    ''' <summary>
    ''' Any deserialization failure is logged with the raw JSON and turned into an empty list.
    ''' Because of this, callers cannot tell a malformed payload apart from a server that has no
    ''' accounts.
    ''' </summary>
    Private Shared Function TryDeserialize(json As String) As List(Of AccountWithBasicInfo)
        Try
            Return JsonConvert.DeserializeObject(Of List(Of AccountWithBasicInfo))(json)
        Catch ex As Exception
            Log.Error($"Unable to deserialize JSON: {json}", ex)
            Return New List(Of AccountWithBasicInfo)
        End Try
    End Function

    ''' <summary>
    ''' Reads the same client-level endpoint that GetServerSettingsAsync uses when accountId is 0,
    ''' but keeps only ClientCode.
    ''' </summary>
    Public Shared Async Function GetClientCodeAsync(accessToken As String, clientId As Integer) As Task(Of String)
        Dim endpoint As String = EndPoints.ClientSettings(clientId)

        Dim response As String = Await MakeRequestAndGetResponseAsync(endpoint, accessToken)
        Dim clientSettingsResponse As ClientSettingsResponse = ClientSettingsResponse.Deserialize(response)

        Return clientSettingsResponse.ClientCode
    End Function


    Public Shared Async Function GetServerSettingsAsync(accessToken As String, clientId As Integer, accountId As Integer) As Task(Of PersistableSettings)

        Dim endpoint As String
        ' An accountId of 0 means client-level settings. For example, (clientId 5, accountId 0)
        ' reads ClientSettings(5). Any other accountId reads that account's settings and ignores
        ' clientId.
        If accountId = 0 Then
            endpoint = EndPoints.ClientSettings(clientId)
        Else
            endpoint = EndPoints.AccountSettings(accountId)
        End If

        Dim response As String = Await MakeRequestAndGetResponseAsync(endpoint, accessToken)
        Dim clientSettingsResponse As ClientSettingsResponse = ClientSettingsResponse.Deserialize(response)


        Return clientSettingsResponse.Settings
    End Function

    Public Shared Async Function GetAllAccountsAndClientsAsync(accessToken As String) As Task(Of List(Of AccountWithBasicInfo))

        Dim endpoint As String = EndPoints.AllAccountsAndClientsEndPoint()

        Dim response As String = Await MakeRequestAndGetResponseAsync(endpoint, accessToken)

        ' A blank body throws here. A non-blank body that is not valid JSON falls back to an empty
        ' list instead.
        If String.IsNullOrWhiteSpace(response) Then
            Throw New Exception("Response from server is empty")
        End If

        Dim listAccounts As List(Of AccountWithBasicInfo) = TryDeserialize(response)
        Return listAccounts

    End Function

    Private Shared Async Function MakeRequestAndGetResponseAsync(url As String, accessToken As String) As Task(Of String)

        Dim responseContentAsString As String

        ' A new wrapper is built for every request and carries only this call's token.
        Dim client As New HttpClientWrapper With {.BearerToken = accessToken}
        responseContentAsString = Await client.DoGetRequestAndReadResponseOrThrowAsync(url, Nothing)

        Return responseContentAsString

    End Function

End Class

<Serializable>
<SerializedIn("Received from LorviLin endpoints", Method.GetMethod, "")>
Public Class ClientSettingsResponse
    Public Sub New()
    End Sub

    ''' <summary>
    ''' Unlike TryDeserialize, this does not catch errors, so invalid JSON raises an exception from
    ''' JsonConvert to the caller.
    ''' </summary>
    Public Shared Function Deserialize(json As String) As ClientSettingsResponse
        Return JsonConvert.DeserializeObject(Of ClientSettingsResponse)(json)
    End Function

    Public Property AccountName As String
    Public Property ClientName As String
    Public Property ClientCode As String
    Public Property PublicKey As String
    Public Property Settings As PersistableSettings

End Class


End Namespace
