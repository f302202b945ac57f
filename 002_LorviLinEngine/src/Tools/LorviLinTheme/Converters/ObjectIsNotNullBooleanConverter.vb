' Turns any bound value into True when it is set and False when it is Nothing.
Imports System.Globalization
Imports System.Windows.Data

' ReSharper disable once CheckNamespace
Namespace Tools.LorviLinTheme.Converters
    <ValueConversion(GetType(Object), GetType(Boolean))>
    Public Class ObjectIsNotNullBooleanConverter
        Implements IValueConverter

#Region "Public methods"

        Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
            ' Only Nothing gives False. Empty strings, zero and DependencyProperty.UnsetValue all
            ' count as set and give True.
            Return value IsNot Nothing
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
