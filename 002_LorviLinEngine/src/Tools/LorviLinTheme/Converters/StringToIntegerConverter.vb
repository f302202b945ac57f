' Converts both ways between text and an Integer, returning 0 for text that does not parse.
Imports System.Globalization
Imports System.Windows.Data

' ReSharper disable once CheckNamespace
Namespace Tools.LorviLinTheme.Converters
    <ValueConversion(GetType(String), GetType(Integer))>
    Public Class StringToIntegerConverter
        Implements IValueConverter

#Region "Public methods"

        Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
            ' CStr keeps Nothing as Nothing, and TryParse then fails and 0 is returned. Parsing
            ' uses the current culture with the default integer style, so "12" gives 12, while
            ' "12.5" or "1,000" give 0.
            Dim stringValue = CStr(value)
            Dim integerValue = 0
            If Not Integer.TryParse(stringValue, integerValue) Then Return 0
            Return integerValue
        End Function

        Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
            ' Writing back rounds a Double to even through CInt and formats the result with the
            ' current culture.
            Dim integerValue As Integer = CInt(value)
            Return integerValue.ToString
        End Function

#End Region

    End Class
End Namespace
