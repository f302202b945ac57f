' Converts a System.Drawing.Color into a WPF SolidColorBrush through the ToSolidColorBrush
' extension, handling Color.Empty as a separate case before the extension is called.
Imports System.Drawing
Imports System.Globalization
Imports System.Windows.Data
Imports System.Windows.Media
Imports LorviLin.Common.Extensions

' ReSharper disable once CheckNamespace
Namespace Tools.LorviLinTheme.Converters
    <ValueConversion(GetType(System.Drawing.Color), GetType(SolidColorBrush))>
    Public Class ColorToSolidColorBrushConverter
        Implements IValueConverter

#Region "Public methods"

        Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert

            ' Nothing unboxes to Color.Empty and so takes the first branch. A value that is not a
            ' Color throws InvalidCastException.
            Dim colorValue = CType(value, System.Drawing.Color)

            ' Color equality compares ARGB value, name and state. Only Empty itself matches here,
            ' not a transparent black built with FromArgb(0,0,0,0).
            If colorValue = System.Drawing.Color.Empty Then
                Return System.Drawing.Color.White
            Else
                Return colorValue.ToSolidColorBrush()
            End If

        End Function

        ''' <summary>
        ''' Only forward conversion exists, so writing back throws.
        ''' </summary>
        Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
            Throw New Exception()
        End Function

#End Region

    End Class
End Namespace
