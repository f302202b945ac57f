' Shows an element only while every bound Boolean is False, and collapses it otherwise.
Imports System.Globalization
Imports System.Linq
Imports System.Windows
Imports System.Windows.Data

Namespace Tools.LorviLinTheme.Converters
Public Class MultibindingBooleanToVisibilityAllFalseOrCollapsedConverter
    Implements IMultiValueConverter

    Public Function Convert(ByVal values As Object(), ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object Implements IMultiValueConverter.Convert
        ' A single True value or a not-yet-resolved UnsetValue collapses the element. An empty
        ' values array makes All succeed and yields Visible.
        If values.All(Function(value) value IsNot DependencyProperty.UnsetValue AndAlso CBool(value) = False) Then
            Return Visibility.Visible
        End If
        Return Visibility.Collapsed
    End Function

    Public Function ConvertBack(ByVal value As Object, ByVal targetTypes As Type(), ByVal parameter As Object, ByVal culture As CultureInfo) As Object() Implements IMultiValueConverter.ConvertBack
        Return Nothing
    End Function
End Class
End Namespace
