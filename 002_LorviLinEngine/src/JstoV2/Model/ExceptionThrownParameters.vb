' Top-level parameters of a Runtime.exceptionThrown event: when it was thrown, and its details
' object.
Imports LorviLin.Common.Attributes
Namespace JstoV2.Model

    <Serializable, SerializedIn("ConsoleHandler", Method.LoadSettings)>
    Public Class ExceptionThrownParameters
        Public Property Timestamp As Long
        Public Property ExceptionDetails As ExceptionDetails
    End Class
End Namespace
