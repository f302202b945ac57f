' Reports which browser runtime backs the Power BI view as tracking metadata: a two-item array
' holding the runtime label and then the browser version. Instances come only from GetValue, since
' the constructor is private. GetValue asks WebView2 for an installed browser version and falls
' back to the CEF label with the expected CEF version when none is found.
Imports Microsoft.Web.WebView2.Core
Imports LorviLin.Stats.Tracking
Imports Xilium.CefGlue

Namespace PowerBiV2
Friend Class PowerBiRuntimeMetadata
    Implements IMetadata

    Private Const Edge As String = "Edge"
    Private Const Cef As String = "CEF"

    Private ReadOnly _runtime As String
    Private ReadOnly _browserVersion As String

    Public ReadOnly Property Metadata As String() Implements IMetadata.Metadata
        Get
            Return New String() {_runtime, _browserVersion}
        End Get
    End Property

    Private Sub New(runtime As String, browserVersion As String)
        _runtime = runtime
        _browserVersion = browserVersion
    End Sub

    Public Shared Function GetValue() As IMetadata
        Try
            Dim browserVersion = CoreWebView2Environment.GetAvailableBrowserVersionString()
            ' A Nothing version and a thrown not-found exception both give the same CEF result.
            If browserVersion Is Nothing Then
                Return New PowerBiRuntimeMetadata(Cef, CefRuntime.GetExpectedCefVersion())
            Else
                Return New PowerBiRuntimeMetadata(Edge, browserVersion)
            End If
        Catch ex As WebView2RuntimeNotFoundException
            Return New PowerBiRuntimeMetadata(Cef, CefRuntime.GetExpectedCefVersion())
        End Try

    End Function
End Class
End Namespace
