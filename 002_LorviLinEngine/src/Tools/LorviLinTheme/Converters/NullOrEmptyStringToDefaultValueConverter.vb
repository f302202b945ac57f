' Substitutes a fallback, supplied as the converter parameter, for a bound string that is Nothing
' or empty.
Imports System.Globalization
Imports System.Windows.Data

' ReSharper disable once CheckNamespace
Namespace Tools.LorviLinTheme.Converters
    <ValueConversion(GetType(String), GetType(String))>
    Public Class NullOrEmptyStringToDefaultValueConverter
        Implements IValueConverter

#Region "Public methods"

        Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
            Dim stringValue As String = TryCast(value, String)
            ' TryCast turns non-string values into Nothing, so they also get the fallback. A
            ' whitespace string such as " " is kept as is. For example, with parameter "N/A" an
            ' empty string shows N/A.
            Return If(String.IsNullOrEmpty(stringValue), parameter, stringValue)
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
