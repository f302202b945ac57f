' Queries abbreviation predictions for a context string.
Namespace PowerPoint.AzureOpenAI.Abbreviations
    Public Interface IAbbreviationQueryStrategy
        Function QueryAsync(context As String) As Task(Of List(Of AbbreviationPrediction))
    End Interface
End Namespace
