' Returns True only when every bound value converts to True.
Imports System.Globalization
Imports System.Linq
Imports System.Windows.Data

Namespace Tools.LorviLinTheme.Converters
Public Class MultipleBooleanAllTrueConverter
    Implements IMultiValueConverter

    Public Function Convert(ByVal values As Object(), ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object Implements IMultiValueConverter.Convert
        ' An empty array gives True. Nothing converts to False, while
        ' DependencyProperty.UnsetValue cannot be converted by CBool and throws.
        Return values.All(Function(value) CBool(value))
    End Function

    Public Function ConvertBack(ByVal value As Object, ByVal targetTypes As Type(), ByVal parameter As Object, ByVal culture As CultureInfo) As Object() Implements IMultiValueConverter.ConvertBack
        Return Nothing
    End Function
End Class
End Namespace
