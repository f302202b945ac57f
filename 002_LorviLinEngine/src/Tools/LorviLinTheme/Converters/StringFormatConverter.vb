' Formats a string from a multibinding: the first value is the format string and the remaining
' values fill its placeholders.
Imports System.Globalization
Imports System.Linq
Imports System.Windows.Data

Namespace Tools.LorviLinTheme.Converters
Public Class StringFormatConverter
    Implements IMultiValueConverter

    Public Function Convert(ByVal values As Object(), ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object Implements IMultiValueConverter.Convert
        ' A first value that is not a string gives Nothing instead of throwing.
        Dim format = TryCast(values(0), String)

        Dim data = values.ToList().Skip(1).ToArray()

        If format Is Nothing Then
            Return Nothing
        End If

        If data Is Nothing Then
            Return Nothing
        End If

        ' For values ("{0} of {1}", 3, 10) the result is "3 of 10". The culture argument is not
        ' passed on, and a placeholder beyond the supplied values throws FormatException.
        Return String.Format(format, data)
    End Function

    Public Function ConvertBack(ByVal value As Object, ByVal targetTypes As Type(), ByVal parameter As Object, ByVal culture As CultureInfo) As Object() Implements IMultiValueConverter.ConvertBack
        Throw New NotSupportedException()
    End Function
End Class
End Namespace
