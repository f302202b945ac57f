Imports System.Globalization
Imports System.Windows.Data

' ReSharper disable once CheckNamespace
Namespace Tools.LorviLinTheme.Converters
    ''' <summary>
    ''' Converter which converts a value to true if it equals to the parameter, else it returns false
    ''' </summary>
    <ValueConversion(GetType(Object), GetType(Boolean))>
    Public Class ComparisonConverter
        Implements IValueConverter

#Region "Public methods"

        Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
            ' Null gives Nothing rather than False, which leaves a bound check box indeterminate.
            If value Is Nothing Then Return Nothing
            ' Equals also compares types, so a string parameter "1" does not match an integer 1.
            Return value.Equals(parameter)
        End Function

        Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
            ' Only a true value sends the parameter back. Any other value returns
            ' Binding.DoNothing, so the source keeps its value, as a radio button group needs.
            Return If(value?.Equals(True), parameter, Binding.DoNothing)
        End Function

#End Region

    End Class
End Namespace
