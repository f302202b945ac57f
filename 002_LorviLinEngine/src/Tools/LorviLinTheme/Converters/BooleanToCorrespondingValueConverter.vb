' Maps a Boolean binding value to one of two arbitrary objects configured on the converter;
' converting back is not supported.
Imports System.Globalization
Imports System.Windows.Data

Namespace Tools.LorviLinTheme.Converters
<System.Windows.Data.ValueConversion(GetType(System.Boolean), GetType(System.Object))>
Public Class BooleanToCorrespondingValueConverter
    Implements IValueConverter


    Public Function Convert(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object Implements IValueConverter.Convert
        ' CBool turns Nothing into False, so a null value selects ValueForFalse; a value CBool
        ' cannot convert throws.
        Return If(CBool(value), ValueForTrue, ValueForFalse)
    End Function

    Public Function ConvertBack(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        Throw New NotSupportedException()
    End Function

    Public Property ValueForTrue As Object
    Public Property ValueForFalse As Object
End Class
End Namespace
