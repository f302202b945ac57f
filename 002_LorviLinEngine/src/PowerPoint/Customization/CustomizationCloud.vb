Imports System.Net
Imports Newtonsoft.Json
Imports LorviLin.Common
Imports LorviLin.Common.Config
Imports LorviLin.Common.Logging
Imports LorviLin.Common.Network.WebRequest
Imports LorviLin.Engine.Config.UpdateSystem.Controllers.LorviLinCloud

Namespace PowerPoint.Customization
    ''' <summary>
    ''' Reaches an account's customization on the cloud service and installs it.
    ''' </summary>
    Public Module CustomizationCloud

        ''' <summary>
        ''' The address the account's customization is downloaded from, or Nothing when the service
        ''' holds none for it. Other failures throw.
        ''' </summary>
        Public Async Function GetAccessUri(accountId As Integer, clientId As String) As Task(Of String)
            Dim webRequest As New HttpClientWrapper()
            Using response = Await webRequest.DoGetRequestAsync(EndPoints.CustomizationCloudAccessEndpoint(clientId, accountId.ToString()))
                If response.StatusCode = HttpStatusCode.NotFound Then
                    Return Nothing
                End If
                response.EnsureSuccessStatusCode()
                Dim content = Await response.Content.ReadAsStringAsync()
                Return JsonConvert.DeserializeObject(Of LorviLinCloudCustomizationRepository.CloudCustomizationAdditionalDataDto)(content)?.SasUri
            End Using
        End Function

        ''' <summary>
        ''' Downloads the account's customization and starts its unpacking; returns once the
        ''' download is over. Failures are logged and shown to the user.
        ''' </summary>
        Public Sub UIDownload(clientId As String, accountId As Integer)
            Try
                Dim accessUri = Task.Run(Function() GetAccessUri(accountId, clientId)).GetAwaiter().GetResult()
                If accessUri Is Nothing Then
                    UserDialog.ShowMsgBox($"No customization found for account {accountId}", MsgBoxStyle.MsgBoxSetForeground)
                    Return
                End If
                Dim metadata As New Global.LorviLin.Engine.Config.UpdateSystem.Customization() With {.ClientCode = clientId}
                Dim package As New CloudCustomizationPackage(metadata, accessUri)
                Task.Run(Function() package.DownloadAndStartUnpackAsync()).GetAwaiter().GetResult()
            Catch ex As Exception
                Log.Error($"Error while downloading the customization of account {accountId}", ex)
                UserDialog.ShowMsgBox(ex.Message, MsgBoxStyle.MsgBoxSetForeground)
            End Try
        End Sub
    End Module
End Namespace
