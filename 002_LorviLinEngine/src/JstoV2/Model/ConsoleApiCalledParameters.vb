' Parameters of a DevTools Runtime.consoleAPICalled event: the call type, execution context,
' timestamp, argument array and optional stack trace.
Imports LorviLin.Common.Attributes
Namespace JstoV2.Model

    <Serializable, SerializedIn("ConsoleHandler", Method.LoadSettings)>
    Public Class ConsoleApiCalledParameters
        Public Property Type As String
        Public Property ExecutionContextId As Long
        Public Property Timestamp As Long
        Public Property Args As ConsoleApiCalledArgs()
        Public Property StackTrace As RuntimeStackTrace

    End Class
End Namespace
