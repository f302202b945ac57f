' Turns a System.Drawing.Color binding value into the string returned by the shared
' ConvertColorToHtmlHexa helper, for showing a color as text.
Imports System.Drawing
Imports System.Globalization
Imports System.Windows.Data
Imports LorviLin.Common.Extensions
Imports LorviLin.Common.Style.Colors

' ReSharper disable once CheckNamespace
Namespace Tools.LorviLinTheme.Converters
    <ValueConversion(GetType(Color), GetType(String))>
    Public Class ColorToHtmlConverter
        Implements IValueConverter

#Region "Public methods"

        Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert

            ' Under VB unboxing rules a Nothing value becomes Color.Empty, while a value of any
            ' other type throws InvalidCastException.
            Dim colorValue = CType(value, System.Drawing.Color)
            ' The full name is needed because both System.Drawing and the imported Colors
            ' namespace expose a type called ColorConverter.
            Return LorviLin.Common.Style.Colors.ColorConverter.ConvertColorToHtmlHexa(colorValue)
        End Function

        ''' <summary>
        ''' Writing text back to a color is not implemented and throws.
        ''' </summary>
        Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
            Throw New NotImplementedException()
        End Function

#End Region

    End Class
End Namespace
