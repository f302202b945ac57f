' Immutable request body for the image generation call. JsonProperty maps each property to the
' lowercase key sent in the JSON. The constructor defaults request one standard, vivid 1024x1024
' image.
Imports Newtonsoft.Json

Namespace PowerPoint.AzureOpenAI.UI
Public Class Payload

    <JsonProperty("prompt")>
    Public ReadOnly Property Prompt As String

    ''' <summary>
    ''' The caller reads only the first returned item.
    ''' </summary>
    <JsonProperty("n")>
    Public ReadOnly Property N As Integer

    <JsonProperty("size")>
    Public ReadOnly Property Size As String

    <JsonProperty("quality")>
    Public ReadOnly Property Quality As String

    <JsonProperty("style")>
    Public ReadOnly Property Style As String

    Public Sub New(prompt As String, Optional n As Integer = 1, Optional size As String = "1024x1024", Optional quality As String = "standard", Optional style As String = "vivid")
        Me.Prompt = prompt
        Me.N = n
        Me.Size = size
        Me.Quality = quality
        Me.Style = style
    End Sub

End Class
End Namespace
