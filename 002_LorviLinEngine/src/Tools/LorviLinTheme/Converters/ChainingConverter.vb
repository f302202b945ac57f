' Composes several value converters into one. The instance is itself a list of converters, filled
' in XAML or code, and Convert passes the input through them in list order.
Imports System.Globalization
Imports System.Windows.Data

' ReSharper disable once CheckNamespace
Namespace Tools.LorviLinTheme.Converters
    <ValueConversion(GetType(Object), GetType(Object))>
    Public Class ChainingConverter
        Inherits List(Of IValueConverter)
        Implements IValueConverter

#Region "Public methods"

        ''' <summary>
        ''' Aggregate starts from the input and feeds each output to the next converter, sharing
        ''' targetType, parameter and culture. An empty list returns the input unchanged, and [A, B]
        ''' gives B.Convert(A.Convert(value)).
        ''' </summary>
        Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
            Return Me.Aggregate(value, Function(current As Object, converter As IValueConverter) converter.Convert(current, targetType, parameter, culture))
        End Function

        ''' <summary>
        ''' A chain cannot be reversed, so writing back throws NotSupportedException.
        ''' </summary>
        Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
            Throw New NotSupportedException()
        End Function

#End Region

    End Class
End Namespace
