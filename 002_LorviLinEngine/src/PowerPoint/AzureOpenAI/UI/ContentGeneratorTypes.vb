' Lists the kinds of AI content generation offered, from summarizing to DallE3 and custom
' requests.
Namespace PowerPoint.AzureOpenAI.UI
    Public Enum ContentGeneratorTypes
        Summarize
        Translate
        FindFactualErrors
        FixTypos
        FindTypos
        DallE3
        CustomRequest
    End Enum
End Namespace
