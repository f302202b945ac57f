' Builds a Thickness that sets only the left and top sides from one integer.
Imports System.Globalization
Imports System.Windows
Imports System.Windows.Data

' ReSharper disable once CheckNamespace
Namespace Tools.LorviLinTheme.Converters
    <ValueConversion(GetType(Integer), GetType(Thickness))>
    Public Class LeftTopThicknessConverter
        Implements IValueConverter

#Region "Public methods"

        Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
            ' For example, value 4 gives Thickness(4,4,0,0). CInt rounds fractional doubles to
            ' even, so 4.5 becomes 4.
            Dim integerValue = CInt(value)
            Return New Thickness(integerValue, integerValue, 0, 0)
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
