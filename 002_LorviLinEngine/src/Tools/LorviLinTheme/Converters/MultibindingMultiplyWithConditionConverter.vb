' Scales a bound number by one of two factors chosen by a bound condition.
Imports System.Globalization
Imports System.Windows.Data

Namespace Tools.LorviLinTheme.Converters
Public Class MultibindingMultiplyWithConditionConverter
    Implements IMultiValueConverter

    Public Function Convert(ByVal values As Object(), ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object Implements IMultiValueConverter.Convert
        ' Needs at least two values: the number first, then the condition.
        Dim value = CDbl(values(0))
        Dim condition = CBool(values(1))

        ' With value 100, MultiplyValueForTrue 1 and MultiplyValueForFalse 0.5, a False condition
        ' gives 50. Unset factors default to 0, so the result is 0.
        Return If(condition, MultiplyValueForTrue * value, MultiplyValueForFalse * value)
    End Function

    Public Function ConvertBack(ByVal value As Object, ByVal targetTypes As Type(), ByVal parameter As Object, ByVal culture As CultureInfo) As Object() Implements IMultiValueConverter.ConvertBack
        Throw New NotSupportedException()
    End Function

    Public Property MultiplyValueForTrue As Double

    Public Property MultiplyValueForFalse As Double
End Class
End Namespace
