' Converts both ways between invariant-culture text and a Single, returning 0 for text that does
' not parse.
Imports System.Globalization
Imports System.Windows.Data

' ReSharper disable once CheckNamespace
Namespace Tools.LorviLinTheme.Converters
    <ValueConversion(GetType(String), GetType(Single))>
    Public Class StringToSingleConverter
        Implements IValueConverter

#Region "Public methods"

        Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
            ' AllowDecimalPoint accepts only digits with an optional period. For example, "3.5"
            ' gives 3.5, while "-1", "1,5", " 2" or "1e3" fail and give 0, as does Nothing.
            Dim stringValue = CStr(value)
            Dim integerValue As Single = 0
            If Not Single.TryParse(stringValue, Globalization.NumberStyles.AllowDecimalPoint, CultureInfo.InvariantCulture, integerValue) Then Return 0.0F
            Return integerValue
        End Function

        Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
            ' Formats with the invariant culture, matching the parser above, so a value like 2.5
            ' writes back as "2.5" in every locale.
            Dim integerValue As Single = CSng(value)
            Return integerValue.ToString(CultureInfo.InvariantCulture)
        End Function

#End Region

    End Class
End Namespace
