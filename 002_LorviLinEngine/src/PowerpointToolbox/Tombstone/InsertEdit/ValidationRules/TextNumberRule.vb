Option Strict On
Imports System.Globalization

Namespace PowerpointToolbox.Tombstone.InsertEdit.ValidationRules
''' <summary>
''' Rule used to check a string that should be converted in an integer or a double value.
''' </summary>
Public Class TextNumberRule

    Public Shared Function IsValid(value As String) As Boolean
        Dim tmp As Double
        Return TryParse(value, tmp)
    End Function

    Public Shared Function TryParse(s As String, ByRef result As Double) As Boolean
        ' Invariant culture makes "." the only decimal separator. Thousands separators and
        ' exponents are rejected, so "1,5" and "1e3" fail.
        Return Double.TryParse(s, NumberStyles.AllowLeadingWhite Or NumberStyles.AllowTrailingWhite Or NumberStyles.AllowLeadingSign Or NumberStyles.AllowDecimalPoint, CultureInfo.InvariantCulture, result)
    End Function

    Public Shared Function ConvertToString(result As Double) As String
        ' Writes no exponent and no trailing zeros, e.g. 2.5 → "2.5" and 3 → "3".
        Dim formatString = "0." & StrDup(339, "#"c)
        Return result.ToString(formatString, CultureInfo.InvariantCulture)
    End Function

End Class
End Namespace
