Imports Newtonsoft.Json

Namespace PowerPoint.Translator.DTO
    ''' <summary>
    ''' One translated text of the translation service's reply, in the order of the texts sent.
    ''' </summary>
    <Serializable>
    Public Class TranslationDTO
        <JsonProperty("detected_source_language")>
        Public Property DetectedSourceLanguage As String
        <JsonProperty("text")>
        Public Property Text As String
    End Class

    ''' <summary>
    ''' The translation service's reply to a translate request.
    ''' </summary>
    <Serializable>
    Public Class TranslationResultDTO
        <JsonProperty("translations")>
        Public Property Translations As List(Of TranslationDTO)
    End Class

    ''' <summary>
    ''' The body the translation service sends with a bad request.
    ''' </summary>
    <Serializable>
    Public Class ErrorResultDTO
        <JsonProperty("message")>
        Public Property Message As String
    End Class
End Namespace
