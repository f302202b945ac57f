Imports Newtonsoft.Json
Imports Newtonsoft.Json.Converters

Namespace Tools.AutoUpdate.WebUpdate

    Public Class JsonSerializer(Of T)

        Public Shared Function Deserialize(json As String) As T
            ' VersionConverter lets Version properties such as VersionLimit parse from strings.
            Return JsonConvert.DeserializeObject(Of T)(json, New JsonConverter() {New VersionConverter()})
        End Function
    End Class
End Namespace
