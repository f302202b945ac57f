' Image service for items whose image entry holds a URL. The image is downloaded over HTTP and the
' response body is returned as bytes. smallVersion is not used.
Imports System.Net.Http
Imports System.Threading.Tasks
Imports LorviLin.Common.Extensions
Imports LorviLin.Common.Network.WebRequest
Imports LorviLin.Engine.PowerPoint.TemplateWizard.ContentProviders

Namespace PowerPoint.TemplateWizard.UI.ViewModel.SelectedItemDataService

    Public Class RemoteDataService
        Inherits DataServiceBase

        Public Sub New(imageField As String,
                       labelField As String,
                       initialsField As String,
                       contentProvider As IContentProvider)
            MyBase.New(imageField, labelField, initialsField, contentProvider)
        End Sub

        Public Overrides Async Function GetImageAsync(externalId As String, smallVersion As Boolean) As Task(Of Byte())
            Dim url As String = GetCurrentItem(externalId).Data.GetValueOrDefault(ImageField)
            ' Without a URL, the task completes with Nothing and no request is made.
            If url Is Nothing Then
                Return Nothing
            End If

            ' A fresh client is configured on every call, with an empty interceptor list.
            Dim client As IHttpClientWrapper =
                    HttpClientWrapperHelper.GetConfiguredClientHandler(New IHttpInterceptor() {}, Nothing)

            Dim response As HttpResponseMessage = Await client.DoGetRequestAsync(url)
            ' The whole response body is buffered into memory before it is returned.
            Return Await response.Content.ReadAsByteArrayAsync()
        End Function


    End Class

End Namespace
