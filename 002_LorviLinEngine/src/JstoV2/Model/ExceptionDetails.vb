' Maps exceptionDetails from a DevTools Runtime.exceptionThrown event: the message text, source
' position, script id and URL, stack trace, thrown object, and execution context.
Imports LorviLin.Common.Attributes
Namespace JstoV2.Model

    <Serializable, SerializedIn("ConsoleHandler", Method.LoadSettings)>
    Public Class ExceptionDetails
        Public Property ExceptionId As Long
        Public Property Text As String
        Public Property LineNumber As Long
        Public Property ColumnNumber As Long
        Public Property ScriptId As String
        Public Property Url As String
        Public Property StackTrace As RuntimeStackTrace
        Public Property Exception As ExceptionObject
        Public Property ExecutionContextId As Long

    End Class
End Namespace
