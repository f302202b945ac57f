Imports Newtonsoft.Json

Namespace PowerPoint.AzureOpenAI.Abbreviations
    ''' <summary>
    ''' One entry of the abbreviation glossary the AI service returns: the abbreviation, the words
    ''' it stands for and how confident the service is (0 to 1).
    ''' </summary>
    <Serializable>
    Public Class AbbreviationPrediction
        <JsonProperty("abbreviation")>
        Public Property Abbreviation As String
        <JsonProperty("definition")>
        Public Property Definition As String
        <JsonProperty("confidence")>
        Public Property Confidence As Double

        ''' <summary>
        ''' Of two predictions, the one with the higher confidence; the first on a tie.
        ''' </summary>
        Public Shared Function HighestConfidence(first As AbbreviationPrediction, second As AbbreviationPrediction) As AbbreviationPrediction
            Return If(second.Confidence > first.Confidence, second, first)
        End Function
    End Class
End Namespace
