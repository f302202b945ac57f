' Builds an abbreviation predictor that queries an Azure OpenAI endpoint with a prompt asking for
' a JSON glossary of all-caps abbreviations. Get wires that prompt through a request body factory,
' a controller and a query strategy into a slide-level strategy, while ValidEndpoint checks the
' same configured endpoint.
Imports LorviLin.Engine.PowerPoint.AzureOpenAI.Abbreviations
Imports LorviLin.Engine.PowerPoint.AzureOpenAI.Authentication
Imports LorviLin.Engine.PowerPoint.AzureOpenAI.Controller

Namespace PowerPoint.AzureOpenAI.Abbreviations
Public Module Prediction
    Public Function [Get](ByVal azureAIAuthentication As IAzureAIAuthentication) As IAbbreviationPredictionStrategy
        ' The format block asks for a JSON array whose objects have abbreviation, definition and
        ' confidence keys.
        Const promptText As String = "Generate an abbreviation glossary from the input text. Ignore all abbreviations not in all-caps. In an abbreviation, you have to find one word per letter. 4 letters = 4 words, never find less. Example : FYI means For Your Information." & vbCrLf _
         & "Do not include any explanations, only provide a RFC8259 compliant JSON response following this format without deviation." & vbCrLf _
         & "" & vbCrLf _
         & "[{""abbreviation"": ""The abbreviation. Example: STE""," & vbCrLf _
         & """definition"": ""The words the abbreviation shortens, in the language of the input. Give only one word for each capital letter. Example: Short Term Exercise""," & vbCrLf _
         & """confidence"": ""Percentage between 0 and 1 of how confident you are the meaning is correct. Example: 0.2""" & vbCrLf _
         & "}]" & vbCrLf _
         & "The JSON response:"

        ' Temperature and MaxToken reach the body factory, while the prompt text itself goes to
        ' the query strategy.
        Dim promptData As New PromptData With {.Prompt = promptText, .Temperature = 0, .MaxToken = 1500}
        Dim endpoint = Config.AccountSettings.EffectiveSettings.EffectiveSettings.Instance.AzureAiApp.Endpoint
        Dim bodyFactory As New RequestBodyFactory(endpoint, promptData.Temperature, promptData.MaxToken)
        ' One factory instance both builds request bodies and, through its ResponseHandler,
        ' handles the replies.
        Dim aiController As New AzureAiController(bodyFactory, bodyFactory.ResponseHandler, azureAIAuthentication)
        Dim abbreviationQueryStrat = New AbbreviationQueryStrategy(aiController, promptData, endpoint)
        ' Callers receive only the interface, with the query strategy wrapped inside the slide
        ' strategy.
        Dim abbreviationExtractionStrategy As IAbbreviationPredictionStrategy = New AbbreviationSlidePredictionStrategy(abbreviationQueryStrat)
        Return abbreviationExtractionStrategy
    End Function

    ''' <summary>
    ''' Reads the same endpoint setting as Get.
    ''' </summary>
    Public Function ValidEndpoint() As Boolean
        Dim endpoint = Config.AccountSettings.EffectiveSettings.EffectiveSettings.Instance.AzureAiApp.Endpoint
        Return RequestBodyFactory.ValidEndpoint(endpoint)
    End Function
End Module
End Namespace
