Imports LorviLin.Common.Attributes

Namespace PowerPoint.Translator.Settings
	''' <summary>
	''' Translator settings - see <see cref="LorviLinSettings.TranslatorSettings"/>
	''' </summary>
	<Serializable>
	<SerializedIn("TextTranslatorWebAdapterBase", Method.Get, "Exchanges with Deepl")>
	Public Class TranslatorSettings

		''' <summary>
		''' Is translator feature enabled.
		''' </summary>
		Public Property EnableTranslator As Boolean = False

		''' <summary>
		''' Holds authentication key of API Translator.
		''' </summary>
		Public Property TranslatorKey As String = ""

		''' <summary>
		''' Holds source language of API Translator.
		''' </summary>
		Public Property TranslatorSourceLanguage As Languages = Languages.French

		''' <summary>
		''' Holds target language of API Translator.
		''' </summary>
		Public Property TranslatorTargetLanguage As Languages = Languages.English

	End Class
End Namespace
