' JSON shape of one generated image entry: the service's revised prompt and the image URL.
Imports Newtonsoft.Json

Namespace PowerPoint.AzureOpenAI.UI

    <Serializable()> _
    Public Class DalleData
        <JsonProperty("revised_prompt")> _
        Public Property RevisedPrompt As String
        <JsonProperty("url")> _
        Public Property Url As String
    End Class

End Namespace
