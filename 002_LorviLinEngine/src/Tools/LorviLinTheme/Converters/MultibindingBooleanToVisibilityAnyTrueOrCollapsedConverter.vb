' Combines the Boolean inputs of a MultiBinding into a Visibility. A single true input makes the
' target Visible; otherwise it is Collapsed.
Imports System.Globalization
Imports System.Windows
Imports System.Windows.Data

' ReSharper disable once CheckNamespace
Namespace Tools.LorviLinTheme.Converters

    Public Class MultibindingBooleanToVisibilityAnyTrueOrCollapsedConverter
        Implements IMultiValueConverter

#Region "Public methods"

        Function Convert(values() As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IMultiValueConverter.Convert
            ' AndAlso keeps UnsetValue away from CBool and counts it as false. Nothing also counts
            ' as false because CBool(Nothing) is False. An empty array or all-false inputs give
            ' Collapsed.
            If values.Any(Function(value) value IsNot DependencyProperty.UnsetValue AndAlso CBool(value)) Then
                Return Visibility.Visible
            Else
                Return Visibility.Collapsed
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
