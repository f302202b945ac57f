' Singular and plural names for a currency's main and fractional units.
Option Explicit On
Option Strict On
Option Infer Off

Namespace Word.NumberToWords.Currency
Public Interface ICurrency

  ReadOnly Property MainUnit As String
  ReadOnly Property MainUnitPlural As String
  ReadOnly Property FractionalUnit As String
  ReadOnly Property FractionalUnitPlural As String

End Interface
End Namespace
