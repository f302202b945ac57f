' Turns a bound string into True when it has content and False when it is Nothing or empty.
Imports System.Globalization
Imports System.Windows.Data

' ReSharper disable once CheckNamespace
Namespace Tools.LorviLinTheme.Converters
    <ValueConversion(GetType(String), GetType(Boolean))>
    Public Class StringToBooleanConverter
        Implements IValueConverter

#Region "Public methods"

        Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
            Dim stringValue As String = TryCast(value, String)
            ' TryCast turns non-string values into Nothing, so they give False. A whitespace-only
            ' string such as " " gives True.
            Return Not String.IsNullOrEmpty(stringValue)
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
