' Maps a Boolean binding value to one of two configured strings.
Imports System.Globalization
Imports System.Windows.Data

Namespace Tools.LorviLinTheme.Converters
<System.Windows.Data.ValueConversion(GetType(System.Boolean), GetType(System.String))>
Public Class BooleanToStringConverter
    Implements IValueConverter

    Public Function Convert(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object Implements IValueConverter.Convert
        ' A null value converts to False through CBool and yields ValueForFalse.
        Return If(CBool(value), ValueForTrue, ValueForFalse)
    End Function

    Public Function ConvertBack(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        ' No reverse mapping is attempted; Nothing is returned for any input.
        Return Nothing
    End Function

    Public Property ValueForTrue As String

    Public Property ValueForFalse As String
End Class
End Namespace
