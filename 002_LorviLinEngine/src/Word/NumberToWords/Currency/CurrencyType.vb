' Three currencies: euro, dollar and pound; Euro is the default zero value.
Option Explicit On
Option Strict On
Option Infer Off

Namespace Word.NumberToWords.Currency
Public Enum CurrencyType
  Euro
  Dollar
  Pound
End Enum
End Namespace
