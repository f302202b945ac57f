' JSON shape of an image-generation reply: a creation value plus the array of generated image
' entries.
Imports Newtonsoft.Json

Namespace PowerPoint.AzureOpenAI.UI
    <Serializable()> _
    Public Class DalleResponse
        <JsonProperty("created")> _
        Public Property Created As String
        <JsonProperty("data")> _
        Public Property Data As DalleData()
    End Class
End Namespace
