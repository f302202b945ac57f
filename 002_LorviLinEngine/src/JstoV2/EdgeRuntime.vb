' Reports the installed WebView2 (Edge) runtime as a version string, a tag built from it, and an
' installed flag. Each treats a missing runtime as absent instead of letting the exception escape.
Imports Microsoft.Web.WebView2.Core

Namespace JstoV2
    Public Class EdgeRuntime
        Public Shared Function GetRuntimeTag() As String
            ' With no runtime, GetVersion returns Nothing and the tag becomes just "Edge/".
            Return $"Edge/{GetVersion()}"
        End Function

        Public Shared Function GetVersion() As String
            Try
                Return CoreWebView2Environment.GetAvailableBrowserVersionString()
            Catch ex As WebView2RuntimeNotFoundException
                Return Nothing
            End Try
        End Function

        Public Shared ReadOnly Property EdgeRuntimeIsInstalled As Boolean
            Get
                Try
                    Return Not CoreWebView2Environment.GetAvailableBrowserVersionString() Is Nothing
                Catch ex As WebView2RuntimeNotFoundException
                    Return False
                End Try
            End Get
        End Property
    End Class
End Namespace
