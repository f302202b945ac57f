' Carries a slide's text to Azure OpenAI as a list of placeholders, each with an id and its text
' held as separate strings.
Imports System.Collections.Generic
Imports LorviLin.Common.Attributes

Namespace PowerPoint.AzureOpenAI
    <SerializedIn("Exchanges with Azure OpenAI")>
    <Serializable>
    Public Class PlaceholderDTO
        Public Property Id As Integer
        Public Property TextContent As List(Of String)
    End Class

    <SerializedIn("Exchanges with Azure OpenAI")>
    <Serializable>
    Public Class SlideDTO
        ''' <summary>
        ''' Starts as an empty list, so callers can add shapes without creating it first.
        ''' </summary>
        Public Property Shapes As List(Of PlaceholderDTO) = New List(Of PlaceholderDTO)()
    End Class
End Namespace
