Namespace PowerBiV2.View
    Friend NotInheritable Class PowerBiLinks
        Private Sub New()
        End Sub

        ''' <summary>
        ''' Opens an absolute http or https link of the page in the user's browser; anything else
        ''' throws, and the page's request is rejected.
        ''' </summary>
        Public Shared Sub OpenInBrowser(link As String)
            Dim linkUri As Uri = Nothing
            If link Is Nothing OrElse Not Uri.TryCreate(link, UriKind.Absolute, linkUri) OrElse
               (linkUri.Scheme <> Uri.UriSchemeHttp AndAlso linkUri.Scheme <> Uri.UriSchemeHttps) Then
                Throw New ArgumentException("Only http and https links can be opened.")
            End If
            Process.Start(linkUri.AbsoluteUri)
        End Sub
    End Class
End Namespace
