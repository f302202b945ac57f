' Contract that turns an integer index into a string.
Option Explicit On
Option Strict On
Option Infer Off

Namespace Tools.Translation
Public Interface INumberTranslatorService

  Function Translate(index As Integer) As String

End Interface
End Namespace
