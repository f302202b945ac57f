' Holds the array of call frames from a DevTools stack trace object.
Imports LorviLin.Common.Attributes

Namespace JstoV2.Model
    <Serializable, SerializedIn("ConsoleHandler", Method.LoadSettings)>
    Public Class RuntimeStackTrace
        Public Property CallFrames As CallFrame()
    End Class
End Namespace
