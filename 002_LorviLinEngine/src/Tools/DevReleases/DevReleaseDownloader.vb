Imports System.IO
Imports System.Net.Http
Imports System.Threading.Tasks

Namespace Tools.DevReleases

    ''' <summary>
    ''' Saves a development build's artifact (a signed download URL, so no token is sent) into the
    ''' temporary folder, where the update installer unpacks it.
    ''' </summary>
    Public Class DevReleaseDownloader

        Public Shared Async Function DownloadRelease(downloadUrl As String) As Task(Of String)
            Dim setupPath As String = Path.Combine(Path.GetTempPath(), $"LorviLinDevRelease_{Guid.NewGuid():N}.zip")
            Using client As New HttpClient()
                Using response = Await client.GetAsync(downloadUrl)
                    response.EnsureSuccessStatusCode()
                    Using file = System.IO.File.Create(setupPath)
                        Await response.Content.CopyToAsync(file)
                    End Using
                End Using
            End Using
            Return setupPath
        End Function
    End Class
End Namespace
