' Translates a batch of strings asynchronously into a sequence of TranslationDTO.
Imports LorviLin.Engine.PowerPoint.Translator.DTO

Namespace PowerPoint.Translator
    Public Interface ITextTranslator
        Function TranslateAsync(texts As IEnumerable(Of String)) As Task(Of IEnumerable(Of TranslationDTO))
    End Interface
End Namespace
