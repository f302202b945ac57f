Imports System.Globalization

''' <summary>
''' A class aimed at detecting the language of the app to use the right database for Power Bi
''' </summary>
Public Class LanguageDetector
    Private Shared ReadOnly SupportedLanguages As String() =
        {
            "ar-sa", "bg-bg", "ca-es", "cs-cz", "da-dk", "de-de", "el-gr", "en-us", "es-es", "et-ee", "eu-es", "fi-fi",
            "fr-fr", "gl-es", "he-il", "hi-in", "hr-hr", "hu-hu", "id-id", "it-it", "ja-jp", "kk-kz", "ko-kr", "lt-lt",
            "lv-lv", "ms-my", "nb-no", "nl-nl", "pl-pl", "pt-br", "pt-pt", "ro-ro", "ru-ru", "sk-sk", "sl-si",
            "sr-cyrl-rs", "sr-latn-rs", "sv-se", "th-th", "tr-tr", "uk-ua", "vi-vn", "zh-cn", "zh-tw"
        }

    ''' <summary>
    ''' Format the language of the app to use it with Power Bi
    ''' </summary>
    ''' <returns>Power Bi language format (default: "en-us")</returns>
    Public Shared Function GetPowerBiLanguage() As String
        ' The culture name is lowercased to match the list, e.g. "fr-FR" becomes "fr-fr".
        Dim lorvilinLanguage = CultureInfo.CurrentCulture.ToString().ToLower()
        ' Only exact matches count, so "fr-ca", a neutral "fr" or the invariant culture's empty
        ' name all fall back to "en-us".
        Return If(SupportedLanguages.Contains(lorvilinLanguage), lorvilinLanguage, "en-us")
    End Function

End Class
