' The two fields read from a thrown JavaScript value: its class name and description text.
Imports LorviLin.Common.Attributes
Namespace JstoV2.Model

    <Serializable, SerializedIn("ConsoleHandler", Method.LoadSettings)>
    Public Class ExceptionObject
        Public Property ClassName As String
        Public Property Description As String
    End Class
End Namespace
