' Formats the number as plain decimal digits with the invariant culture, so output does not depend
' on the user's regional settings.
Imports System.Globalization

Namespace Tools.Translation
    Public Class NumberToStringNumberTranslatorService
        Implements INumberTranslatorService

        Public Function Translate(index As Integer) As String Implements INumberTranslatorService.Translate
            Return index.ToString(CultureInfo.InvariantCulture)
        End Function
    End Class
End Namespace
