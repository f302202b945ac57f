' Data shape for one stack frame of a DevTools Runtime stack trace, filled by JSON
' deserialization.
Imports LorviLin.Common.Attributes
Namespace JstoV2.Model

    <Serializable, SerializedIn("ConsoleHandler", Method.LoadSettings)>
    Public Class CallFrame
        Public Property ColumnNumber As Long
        Public Property FunctionName As String
        Public Property LineNumber As Long
        Public Property ScriptId As Long
        Public Property Url As String
    End Class
End Namespace
