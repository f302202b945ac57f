' Two languages, English and French; English is the default zero value.
Option Explicit On
Option Strict On
Option Infer Off

Namespace Word.NumberToWords.Language
Public Enum LanguageChoice
  English
  French
End Enum
End Namespace
