' Builds a horizontal-only Thickness from one integer, padding left and right by the same amount.
Imports System.Globalization
Imports System.Windows
Imports System.Windows.Data

' ReSharper disable once CheckNamespace
Namespace Tools.LorviLinTheme.Converters
    <ValueConversion(GetType(Integer), GetType(Thickness))>
    Public Class LeftRightThicknessConverter
        Implements IValueConverter

#Region "Public methods"

        Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
            ' CInt rounds fractional doubles to even. For example, 2.5 becomes 2, and a value of 8
            ' gives Thickness(8,0,8,0).
            Dim integerValue = CInt(value)
            Return New Thickness(integerValue, 0, integerValue, 0)
        End Function

        ''' <summary>
        ''' Only forward conversion exists, so writing back throws a plain Exception.
        ''' </summary>
        Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
            Throw New Exception()
        End Function

#End Region

    End Class
End Namespace
