' Turns a width into equal left and right margins proportional to it, using a factor passed as a
' string parameter.
Imports System.Globalization
Imports System.Windows
Imports System.Windows.Data

' ReSharper disable once CheckNamespace
Namespace Tools.LorviLinTheme.Converters
    <ValueConversion(GetType(Integer), GetType(Thickness))>
    Public Class WidthToThicknessConverter
        Implements IValueConverter

#Region "Public methods"

        Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
            Dim integerValue As Integer = CInt(value)
            ' The factor is parsed with the invariant culture. For example, parameter "0.1" with
            ' width 200 gives an offset of 20 and Thickness(20,0,20,0).
            Dim coeff = Double.Parse(DirectCast(parameter, String), CultureInfo.InvariantCulture)
            ' CInt rounds to even, so width 5 with factor "0.5" gives 2.5, which becomes 2.
            Dim offset = CInt(coeff*integerValue)
            Return New Thickness(offset, 0, offset, 0)
        End Function

        ''' <summary>
        ''' Only forward conversion exists, so writing back throws NotSupportedException.
        ''' </summary>
        Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
            Throw New NotSupportedException()
        End Function

#End Region

    End Class
End Namespace
