' Builds a uniform Thickness with the same integer on all four sides.
Imports System.Globalization
Imports System.Windows
Imports System.Windows.Data

' ReSharper disable once CheckNamespace
Namespace Tools.LorviLinTheme.Converters
    <ValueConversion(GetType(Integer), GetType(Thickness))>
    Public Class ThicknessConverter
        Implements IValueConverter

#Region "Public methods"

        Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
            ' For example, value 3 gives Thickness(3). A Double is rounded to even by CInt, so 3.5
            ' becomes 4 and 2.5 becomes 2.
            Dim integerValue = CInt(value)
            Return New Thickness(integerValue)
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
