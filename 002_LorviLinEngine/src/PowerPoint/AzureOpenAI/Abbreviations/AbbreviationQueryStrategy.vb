Imports Newtonsoft.Json
Imports LorviLin.Common.Logging
Imports LorviLin.Engine.PowerPoint.AzureOpenAI.Controller

Namespace PowerPoint.AzureOpenAI.Abbreviations
    ''' <summary>
    ''' Asks the AI service for the glossary of a text: the glossary prompt as the system message,
    ''' the text as the user's, and the JSON reply read as predictions.
    ''' </summary>
    Public Class AbbreviationQueryStrategy
        Implements IAbbreviationQueryStrategy

        Private ReadOnly _aiController As AzureAiController
        Private ReadOnly _promptData As PromptData
        Private ReadOnly _endpoint As String

        Public Sub New(aiController As AzureAiController, promptData As PromptData, endpoint As String)
            _aiController = aiController
            _promptData = promptData
            _endpoint = endpoint
        End Sub

        ''' <summary>Nothing when the reply is not the JSON glossary asked for.</summary>
        Public Async Function QueryAsync(context As String) As Task(Of List(Of AbbreviationPrediction)) Implements IAbbreviationQueryStrategy.QueryAsync
            Dim reply = Await _aiController.GetResponseAsync(New AzureAiInput(_promptData.Prompt, context), _endpoint, Nothing)
            Try
                Return JsonConvert.DeserializeObject(Of List(Of AbbreviationPrediction))(reply)
            Catch ex As JsonException
                Log.Warning($"The abbreviation glossary reply is not the JSON asked for: {ex.Message}")
                Return Nothing
            End Try
        End Function
    End Class
End Namespace
