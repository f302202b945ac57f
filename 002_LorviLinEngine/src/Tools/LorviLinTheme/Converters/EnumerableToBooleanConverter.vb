' Reports whether a bound collection has at least one item.
Imports System.Globalization
Imports System.Windows.Data

' ReSharper disable once CheckNamespace
Namespace Tools.LorviLinTheme.Converters
    <ValueConversion(GetType(System.Collections.IEnumerable), GetType(Boolean))>
    Public Class EnumerableToBooleanConverter
        Implements IValueConverter

#Region "Public methods"

        Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
            ' Nothing and non-enumerable values both give False. A string also implements
            ' IEnumerable, so "" gives False and "a" gives True. Any stops at the first item, so
            ' long sequences are not walked in full.
            Dim enumerable = TryCast(value, System.Collections.IEnumerable)
            If enumerable Is Nothing Then Return False
            Return enumerable.Cast(Of Object).Any
        End Function

        ''' <summary>
        ''' Nothing is returned, so writing back has no meaningful value.
        ''' </summary>
        Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
            Return Nothing
        End Function

#End Region

    End Class
End Namespace
