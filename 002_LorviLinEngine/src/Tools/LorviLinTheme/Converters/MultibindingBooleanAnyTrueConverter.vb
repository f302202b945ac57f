' Returns True when any bound value converts to True.
Imports System.Globalization
Imports System.Linq
Imports System.Windows.Data

Namespace Tools.LorviLinTheme.Converters
Public Class MultibindingBooleanAnyTrueConverter
    Implements IMultiValueConverter

    Public Function Convert(ByVal values As Object(), ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object Implements IMultiValueConverter.Convert
        ' Values that are not IConvertible, such as null or DependencyProperty.UnsetValue, are
        ' skipped. Nonzero numbers count as True, strings other than "True"/"False" throw, and an
        ' empty array gives False.
        Return values.OfType(Of IConvertible)().Any(AddressOf System.Convert.ToBoolean)
    End Function

    Public Function ConvertBack(ByVal value As Object, ByVal targetTypes As Type(), ByVal parameter As Object, ByVal culture As CultureInfo) As Object() Implements IMultiValueConverter.ConvertBack
        Throw New NotSupportedException()
    End Function
End Class
End Namespace
