Imports System.Text
Imports Microsoft.Web.WebView2.Core
Imports Newtonsoft.Json
Imports LorviLin.Common
Imports LorviLin.Common.Extensions
Imports LorviLin.Common.Logging
Imports LorviLin.Engine.JstoV2.Helpers
Imports LorviLin.Engine.JstoV2.Model
Imports LorviLin.Engine.JstoV2.Handlers.Interface

Namespace JstoV2.Handlers
Public Class ConsoleHandler
            Implements IEdgeHandler

      'https://chromedevtools.github.io/devtools-protocol/1-3/Runtime/#event-consoleAPICalled
' Windows Edge API Documentation for Runtime.consoleAPICalled
' For CallDevToolsProtocolMethod method:
'  https://learn.microsoft.com/en-us/microsoft-edge/webview2/reference/win32/icorewebview2?view=webview2-1.0.2903.40#calldevtoolsprotocolmethod
' For DevToolsProtocolEventReceived event:
'  https://learn.microsoft.com/en-us/microsoft-edge/webview2/reference/win32/icorewebview2_2?view=webview2-1.0.2903.40#add_devtoolsprotocoleventreceived
'
' Runtime.consoleAPICalled
'      Issued when console API was called.

' Parameters
'      type    ConsoleAPICalledType

'Type of the call.
'Permitted values: log, debug, info, error, warning, dir, dirxml, table, trace, clear, startGroup, startGroupCollapsed, endGroup, assert, profile, profileEnd, count, timeEnd

'      args    array of RemoteObject

'Call arguments.
'      executionContextId      ExecutionContextId

'Identifier of the context where the call was made.
'      timestamp   Timestamp

'Call timestamp.
'      stackTrace      StackTrace       optional

'Stack trace captured when the call was made. The async stack chain is automatically reported for the following call types: assert, error, trace, warning. For other types the async call chain can be retrieved using Debugger.getStackTrace and stackTrace.parentId field.

' Runtime.exceptionThrown

'Issued when exception was thrown and unhandled.

' Parameters
'      timestamp       Timestamp
'      exceptionDetails                ExceptionDetails



      Private Const RuntimeConsoleAPICalled As String = "Runtime.consoleAPICalled"
      Private Const RuntimeExceptionThrown As String = "Runtime.exceptionThrown"
            Private Const RuntimeEnable As String = "Runtime.enable"

            Private _logListener As IDisposable
            Private _exceptionListener As IDisposable
      Public Sub Attach(coreWebView2 As CoreWebView2) Implements IEdgeHandler.Attach

        ' Both listeners are attached before Runtime.enable is sent, because the Runtime domain
        ' reports console calls and exceptions only once enabled.
        _logListener = New DevToolsEventListener(coreWebView2, RuntimeConsoleAPICalled, AddressOf OnConsoleApiCalled)
        _exceptionListener = New DevToolsEventListener(coreWebView2, RuntimeExceptionThrown,
                                                                                         AddressOf OnExceptionThrown)
                        ' This is not awaited, so Attach returns before the domain is enabled.
                        ' Events start arriving when the call completes.
                        coreWebView2.CallDevToolsProtocolMethodAsync(RuntimeEnable, "{}").FireAndForget()


      End Sub

      Private Sub OnConsoleApiCalled(sender As Object, e As CoreWebView2DevToolsProtocolEventReceivedEventArgs)
        ' Events without args or parameters are dropped silently.
        If e?.ParameterObjectAsJson Is Nothing Then
          Return
        End If

        ' If parsing or formatting fails, for example on a null Args array, the raw JSON is
        ' logged, so the console output is not lost.
        Try
          Dim parameters As ConsoleApiCalledParameters = JsonConvert.DeserializeObject(Of ConsoleApiCalledParameters)(
                    e.ParameterObjectAsJson)

          ' Every console type logs at Info level, including error and warning. For example,
          ' console.log("a", 1) logs "WebView2: a 1".
          Log.Info($"WebView2: {GetLogMessage(parameters)}")

        Catch ex As Exception
          Log.Info($"WebView2: {e.ParameterObjectAsJson}")
        End Try

      End Sub

      Private Sub OnExceptionThrown(sender As Object, e As CoreWebView2DevToolsProtocolEventReceivedEventArgs)
        If e?.ParameterObjectAsJson Is Nothing Then
          Return
        End If

        Try
          Dim parameters As ExceptionThrownParameters = JsonConvert.DeserializeObject(Of ExceptionThrownParameters)(
                    e.ParameterObjectAsJson)

          ' Exception is optional in the protocol. If it is missing, the resulting
          ' NullReferenceException falls into the catch, and the raw JSON is logged at Error
          ' level.
          Dim exceptionObject As ExceptionObject = parameters.ExceptionDetails.Exception

          Dim messageBuilder As New StringBuilder("WebView2: ")
          messageBuilder.Append(parameters.ExceptionDetails.Text)
          If Not String.IsNullOrWhiteSpace(exceptionObject.ClassName) Then
            messageBuilder.Append($" [{exceptionObject.ClassName}]")
          End If
          messageBuilder.AppendLine()
          ' Description carries the stack text, and each line-feed-separated part becomes its own
          ' log line.
          For Each title In exceptionObject.Description.Split(ControlChars.Lf)
            messageBuilder.AppendLine(title)
          Next

          Log.Error(messageBuilder.ToString)

        Catch ex As Exception
          Log.Error($"WebView2: {e.ParameterObjectAsJson}")
        End Try

      End Sub


      ''' <summary>
      ''' Disposing the listeners stops both event handlers, but the Runtime domain stays enabled on
      ''' the page.
      ''' </summary>
      Public Sub Detach() Implements IEdgeHandler.Detach
        _logListener?.Dispose()
        _exceptionListener?.Dispose()
      End Sub


      Private Function GetLogMessage(parameters As ConsoleApiCalledParameters) As String
        ' Args without a Value are left out, and the others use their default ToString. A null
        ' Args array throws here, and the caller catches it.
        Return String.Join(" ", parameters.Args.Where(Function(a) a.Value IsNot Nothing).Select(Function(a) a.Value))
      End Function
    End Class
End Namespace
