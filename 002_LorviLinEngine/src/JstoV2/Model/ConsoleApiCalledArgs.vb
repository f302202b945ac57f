' One argument of a console API call: its remote type and raw value.
Imports LorviLin.Common.Attributes
Namespace JstoV2.Model

    <Serializable, SerializedIn("ConsoleHandler", Method.LoadSettings)>
    Public Class ConsoleApiCalledArgs
        Public Property Type As String
        Public Property Value As Object
    End Class
End Namespace
