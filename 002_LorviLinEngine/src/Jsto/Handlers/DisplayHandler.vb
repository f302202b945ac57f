' Sends browser console messages to the application log at a level chosen from their Chromium
' severity, tagging each with the instance name, source path and line number.
Imports LorviLin.Common.Logging
Imports Xilium.CefGlue

Namespace Jsto.Handlers
    Friend Class DisplayHandler
        Inherits CefDisplayHandler

        Private Const DefaultInstanceName As String = "JSTO"
        Private ReadOnly _instanceName As String

        Public Sub New(Optional instanceName As String = DefaultInstanceName)
            _instanceName = instanceName
        End Sub

        Protected Overrides Function OnConsoleMessage(browser As CefBrowser, level As CefLogSeverity, message As String, source As String, line As Integer) As Boolean
            Dim logFunction = GetLogFunction(level)
            If logFunction IsNot Nothing Then
                logFunction($"[{_instanceName}:{GetLoggedSource(source)}{line}] {message}")
            End If
            ' False leaves the message to Chromium's own console output as well.
            Return False
        End Function

        Private Function GetLogFunction(level As CefLogSeverity) As Action(Of String)
            ' Fatal and Error map to matching log calls, and every other severity, warnings
            ' included, is logged as Info.
            If level = CefLogSeverity.Fatal Then Return AddressOf Log.Fatal
            If level = CefLogSeverity.[Error] Then Return AddressOf Log.[Error]
            Return AddressOf Log.Info
        End Function

        ''' <summary>
        ''' A null source adds no source text; a source UriBuilder cannot parse is logged as it
        ''' stands, without the colon.
        ''' </summary>
        Private Function GetLoggedSource(source As String) As String
            Try
                If source IsNot Nothing Then
                    Return $"{New UriBuilder(source).Path}:"
                End If
                Return ""
            Catch e As Exception
                Return source
            End Try
        End Function
    End Class
End Namespace
