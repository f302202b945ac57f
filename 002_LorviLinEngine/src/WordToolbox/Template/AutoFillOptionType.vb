' Three option kinds: text, single choice and boolean; Text is the default zero value.
Namespace WordToolbox.Template
Public Enum AutoFillOptionType
  Text
  SingleChoice
  Bool
End Enum
End Namespace
