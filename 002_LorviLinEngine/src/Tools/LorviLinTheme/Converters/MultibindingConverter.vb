' Bundles all MultiBinding values into one object array, so a single target property can receive
' several bound values at once.
Imports System.Globalization
Imports System.Windows.Data

' ReSharper disable once CheckNamespace
Namespace Tools.LorviLinTheme.Converters
    Public Class MultibindingConverter
        Implements IMultiValueConverter

#Region "Public methods"

        Function Convert(values() As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IMultiValueConverter.Convert
            ' ToArray creates a new array, so the result does not share storage with the array WPF
            ' passes in.
            Return values.ToArray
        End Function

        ''' <summary>
        ''' Nothing is returned, so no values flow back to the sources.
        ''' </summary>
        Function ConvertBack(value As Object, targetTypes() As Type, parameter As Object, culture As CultureInfo) As Object() Implements IMultiValueConverter.ConvertBack
            Return Nothing
        End Function

#End Region

    End Class
End Namespace
