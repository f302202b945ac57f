' Adds an integer offset, given as the converter parameter, to a bound integer.
Imports System.Globalization
Imports System.Windows.Data

' ReSharper disable once CheckNamespace
Namespace Tools.LorviLinTheme.Converters
    <ValueConversion(GetType(Integer), GetType(Integer))>
    Public Class NumericOffsetConverter
        Implements IValueConverter

#Region "Public methods"

        Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
            Dim integerValue As Integer = CInt(value)
            ' CInt parses a string parameter, so "-3" with value 10 returns 7. A Double value is
            ' rounded to even before the addition.
            Dim offset As Integer = CInt(parameter)
            Return integerValue + offset
        End Function

        ''' <summary>
        ''' Only forward conversion exists, so writing back throws a plain Exception.
        ''' </summary>
        Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
            Throw New Exception()
        End Function

#End Region

    End Class
End Namespace
