' Combines the Boolean inputs of a MultiBinding into a Visibility. The result is Visible only when
' no input is unset or false; otherwise it is Collapsed.
Imports System.Globalization
Imports System.Windows
Imports System.Windows.Data

' ReSharper disable once CheckNamespace
Namespace Tools.LorviLinTheme.Converters
    Public Class MultibindingBooleanToVisibilityAllTrueOrCollapsedConverter
        Implements IMultiValueConverter

#Region "Public methods"

        Function Convert(values() As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IMultiValueConverter.Convert
            ' UnsetValue arrives while a source has no value yet, and CBool would throw on it.
            ' OrElse tests for it first, so CBool never sees it. An empty values array makes Any
            ' false and so returns Visible.
            If values.Any(Function(value) value Is DependencyProperty.UnsetValue OrElse Not CBool(value)) Then
                Return Visibility.Collapsed
            Else
                Return Visibility.Visible
            End If
        End Function

        ''' <summary>
        ''' Nothing is returned, so the MultiBinding sources receive no values back.
        ''' </summary>
        Function ConvertBack(value As Object, targetTypes() As Type, parameter As Object, culture As CultureInfo) As Object() Implements IMultiValueConverter.ConvertBack
            ' Do the conversion back here
            Return Nothing
        End Function

#End Region

    End Class
End Namespace
