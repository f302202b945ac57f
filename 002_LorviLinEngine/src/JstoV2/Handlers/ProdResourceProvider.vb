' Serves front-end files stored as byte-array resources, looking each one up by the absolute path
' of the request URI. Paths listed as index aliases are served as /index.html, and a missing
' entry, a non-byte entry or a lookup failure all give 404.
Imports System.Resources
Imports LorviLin.Common.Logging
Imports Microsoft.Web.WebView2.Core
Imports LorviLin.Engine.JstoV2.Handlers.[Interface]
Imports LorviLin.Engine.JstoV2.Model

Namespace JstoV2.Handlers
    Public Class ProdResourceProvider
        Implements IResourceProvider

        Private Shared ReadOnly Manager As ResourceManager = My.Resources.WebComponentFiles.ResourceManager

        Public Function GetResource(request As CoreWebView2WebResourceRequest) As EdgeRequestResponse Implements IResourceProvider.GetResource
            Dim requestUri = New Uri(request.Uri)
            Dim resourceName = requestUri.AbsolutePath
            If JstoConstants.IndexAliases.Contains(resourceName) Then
                resourceName = "/index.html"
            End If
            Try
                ' TryCast yields Nothing both when the key is absent and when the stored object
                ' isn't a byte array, and both cases are reported as not found.
                Dim content = TryCast(Manager.GetObject(resourceName), Byte())
                If (content IsNot Nothing) Then
                    Return New EdgeRequestResponse With {.Content = content, .StatusCode = 200, .StatusText = "OK"}
                Else
                    Return New EdgeRequestResponse With {.StatusCode = 404, .StatusText = "NotFound"}
                End If
            Catch ex As Exception
                ' An exception from the lookup is logged only at info level and is treated the
                ' same as a missing file.
                Log.Info($"Unable to find file {resourceName} within web component resources", Nothing)
                Return New EdgeRequestResponse With {.StatusCode = 404, .StatusText = "NotFound"}
            End Try
        End Function
    End Class
End Namespace
