' Holds a server error's Type code; Newtonsoft deserialization throws if Type is missing or null.
Imports Newtonsoft.Json
Imports LorviLin.Common.Attributes

Namespace Tools.Server
    <Serializable>
    <JsonObject(ItemRequired:=Required.Always)>
    <SerializedIn("Exchanges with LorviLin endpoints", Method.Json, "")>
    Public Class ServerRequestResponseContent
        Public Property Type As String
    End Class
End Namespace
