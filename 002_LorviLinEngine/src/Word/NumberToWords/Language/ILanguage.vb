' Contract exposing the language strings And and De, and a WriteInFull text conversion.
Option Explicit On
Option Strict On
Option Infer Off

Namespace Word.NumberToWords.Language
Public Interface ILanguage

  ReadOnly Property [And] As String

  Function WriteInFull(txt As String) As String

  ReadOnly Property De As String

End Interface
End Namespace
