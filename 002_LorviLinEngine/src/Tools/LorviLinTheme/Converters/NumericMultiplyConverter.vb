' Scales a bound integer by a factor passed as a string parameter and returns the result rounded
' to an Integer.
Imports System.Globalization
Imports System.Windows.Data

' ReSharper disable once CheckNamespace
Namespace Tools.LorviLinTheme.Converters
    <ValueConversion(GetType(Integer), GetType(Integer))>
    Public Class NumericMultiplyConverter
        Implements IValueConverter

#Region "Public methods"

        Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
            Dim integerValue As Integer = CInt(value)
            ' DirectCast requires the parameter to be a String. It is parsed with the invariant
            ' culture, so "0.5" means one half in every locale.
            Dim coeff = Double.Parse(DirectCast(parameter, String), CultureInfo.InvariantCulture)
            ' CInt rounds to even. For example, 5 * 0.5 = 2.5 becomes 2, and 7 * 0.5 = 3.5 becomes
            ' 4.
            Return CInt(integerValue * coeff)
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
