' Adds an offset, given as the converter parameter, to a bound numeric value and returns a Double.
Imports System.Globalization
Imports System.Windows.Data

' ReSharper disable once CheckNamespace
Namespace Tools.LorviLinTheme.Converters
    <ValueConversion(GetType(Double), GetType(Double))>
    Public Class DoubleNumericOffsetConverter
        Implements IValueConverter

#Region "Public methods"

        Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
            ' CDbl parses strings with the current culture, so a parameter like "1.5" reads as one
            ' and a half only where the period is the decimal separator. For example, value 10
            ' with parameter "-2" returns 8.
            Dim integerValue = CDbl(value)
            Dim offset = CDbl(parameter)
            Return integerValue + offset
        End Function

        Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
            Throw New NotSupportedException()
        End Function

#End Region

    End Class
End Namespace
