Namespace PowerPoint.Translator
	''' <summary>
	''' Use Deepl REST API to translate strings.
	''' </summary>
	''' <see cref="https://www.deepl.com/docs-api/introduction/"/>
	Public Class TextTranslatorWebAdapterPro
		Inherits TextTranslatorWebAdapterBase

		''' <summary>
		''' Initializes the web adapter
		''' </summary>
		''' <param name="authenticationKey">Account's authentication key retrieved from Deepl</param>
		''' <param name="sourceLanguage">Source language</param>
		''' <param name="targetLanguage">Target language</param>
		''' <param name="preserveFormatting">Preserve leading and trailing whitespace.</param>
		Public Sub New(authenticationKey As String, sourceLanguage As Languages, targetLanguage As Languages, preserveFormatting As Boolean)
			' The base constructor runs first, so anything it does with ApiBaseUrl sees the value
			' from before this assignment.
			MyBase.New(authenticationKey, sourceLanguage, targetLanguage, preserveFormatting)

			' Paid endpoint. DeepL free-plan keys are not accepted here.
			ApiBaseUrl = "https://api.deepl.com/v2"
		End Sub
	End Class

	''' <summary>
	''' Use Deepl REST API to translate strings.
	''' </summary>
	''' <see cref="https://www.deepl.com/docs-api/introduction/"/>
	Public Class TextTranslatorWebAdapterFree
		Inherits TextTranslatorWebAdapterBase

		''' <summary>
		''' Initializes the web adapter
		''' </summary>
		''' <param name="authenticationKey">Account's authentication key retrieved from Deepl</param>
		''' <param name="sourceLanguage">Source language</param>
		''' <param name="targetLanguage">Target language</param>
		''' <param name="preserveFormatting">Preserve leading and trailing whitespace.</param>
		Public Sub New(authenticationKey As String, sourceLanguage As Languages, targetLanguage As Languages, preserveFormatting As Boolean)
			' The two adapters differ only in the base URL set below.
			MyBase.New(authenticationKey, sourceLanguage, targetLanguage, preserveFormatting)

			' Free endpoint. It must be used with a DeepL free-plan key; a paid key belongs with
			' TextTranslatorWebAdapterPro.
			ApiBaseUrl = "https://api-free.deepl.com/v2"
		End Sub
	End Class
End Namespace
