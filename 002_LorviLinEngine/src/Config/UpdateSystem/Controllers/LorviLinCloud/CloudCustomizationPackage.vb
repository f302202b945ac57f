' Downloads a customization from a signed URL held by the package and streams the HTTP response
' body straight into a local file. The URL also serves as the remote file name. After a successful
' download, the metadata's file name is repointed at the local copy, so later steps read from
' disk.
Imports LorviLin.Common.Network.WebRequest
Imports LorviLin.Engine.Config.UpdateSystem.Controllers.BackendControllers

Namespace Config.UpdateSystem.Controllers.LorviLinCloud
    Friend Class CloudCustomizationPackage
        Inherits CustomizationPackage

        Private ReadOnly _sasUri As String


        Public Sub New(ByVal metadata As Customization, sasUri As String)
            MyBase.New(metadata)
            _sasUri = sasUri
        End Sub

        Protected Overrides ReadOnly Property RemoteFileName As String
            Get
                Return _sasUri
            End Get
        End Property


        ''' <summary>
        ''' A non-success status throws from EnsureSuccessStatusCode instead of returning False, so
        ''' a True result means the copy finished.
        ''' </summary>
        Protected Overrides Async Function DownloadAsync(localFilePath As String) As Task(Of Boolean)
            Dim httpClientWrapper As New HttpClientWrapper()

            Using responseMessage = Await httpClientWrapper.DoGetRequestAsync(Me._sasUri)
                Using fileStream = New IO.FileInfo(localFilePath).OpenWrite()
                    responseMessage.EnsureSuccessStatusCode()
                    Using responseStream = Await responseMessage.Content.ReadAsStreamAsync()
                        Await responseStream.CopyToAsync(fileStream)
                    End Using
                End Using
            End Using
            Metadata.FileName = localFilePath
            Return True
        End Function
    End Class
End Namespace
