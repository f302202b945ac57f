' Finds abbreviation predictions across a set of slides asynchronously.
Imports Microsoft.Office.Interop.PowerPoint

Namespace PowerPoint.AzureOpenAI.Abbreviations
    Public Interface IAbbreviationPredictionStrategy
        Function FindAbbreviationsAsync(slides As IEnumerable(Of Slide)) As Task(Of IEnumerable(Of AbbreviationPrediction))
    End Interface
End Namespace
