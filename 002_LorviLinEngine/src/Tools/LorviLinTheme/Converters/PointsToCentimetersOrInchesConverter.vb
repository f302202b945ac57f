' Displays a length given in points as centimeters or inches, chosen by RegionInfoHelper.IsMetric,
' and parses edited text back into points. The converted number is shown with at most two decimals
' in the current UI culture, followed by the unit mark.
Imports System.Globalization
Imports System.Text.RegularExpressions
Imports System.Windows.Data
Imports LorviLin.Common.Helpers
Imports LorviLin.Common.Helpers.Geometry

Namespace Tools.LorviLinTheme.Converters
<System.Windows.Data.ValueConversion(GetType(Double?), GetType(System.String))>
Public Class PointsToCentimetersOrInchesConverter
    Implements IValueConverter

    ''' <summary>
    ''' Matches digits with an optional decimal part, or a bare fraction such as ".5", with either
    ''' dot or comma as separator. No sign is captured, so "-2 cm" reads as 2.
    ''' </summary>
    Private ReadOnly _numberRegex As Regex = New Regex("(\d+([.,]\d*)?)|([.,]\d+)", RegexOptions.Compiled)

    Public Function Convert(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object Implements IValueConverter.Convert
        Dim nullableValue = DirectCast(value, Double?)

        ' Chr(34) is the double-quote character, used as the inch mark.
        Dim measure = If(RegionInfoHelper.IsMetric(), "cm", Chr(34))
        ' A null value shows as an empty string; "0.##" drops trailing zeros, so 2.50 prints as
        ' "2.5".
        Return If((nullableValue.HasValue AndAlso nullableValue.HasValue), PointConverter.FromPointsToCentimetersOrInches(nullableValue.Value).ToString("0.##", CultureInfo.CurrentUICulture) & " " & measure, "")
    End Function

    Public Function ConvertBack(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        Dim content = CStr(value)
        If String.IsNullOrEmpty(content) Then
            Return Nothing
        End If

        ' Only the first number in the text is used; unit text is ignored, and text without digits
        ' returns Nothing.
        Dim matches = _numberRegex.Matches(content)
        If matches.Count < 1 Then
            Return Nothing
        End If

        Dim newValue As Double
        ' The comma is rewritten to a dot and parsed invariantly, so "2,54 cm" and "2.54 cm" both
        ' give 2.54.
        If Not Double.TryParse(matches(0).Value.Replace(",", "."), NumberStyles.AllowDecimalPoint Or NumberStyles.AllowThousands Or NumberStyles.AllowLeadingSign Or NumberStyles.AllowExponent Or NumberStyles.AllowTrailingWhite Or NumberStyles.AllowLeadingWhite, CultureInfo.InvariantCulture, newValue) Then
            Return Nothing
        End If

        Return PointConverter.FromCentimetersOrInchesToPoints(newValue)
    End Function
End Class
End Namespace
