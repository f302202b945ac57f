' Turns a System.Drawing.Color into a WPF brush for strokes drawn on a white background, through
' the ToSolidColorBrush extension.
Imports System.Globalization
Imports System.Windows.Data
Imports System.Windows.Media
Imports Color = System.Drawing.Color
Imports LorviLin.Common.Extensions

Namespace Tools.LorviLinTheme.Converters
<System.Windows.Data.ValueConversion(GetType(System.Drawing.Color), GetType(System.Windows.Media.SolidColorBrush))>
Public Class ColorToWhiteBackgroundStrokeColorConverter
    Implements IValueConverter

    #Region "Properties"

    ''' <summary>
    ''' Private and never reassigned, so very bright colors are always replaced by opaque black.
    ''' </summary>
    Private Property StrokeColor As Color = Color.FromArgb(255, 0, 0, 0)

    #End Region

    #Region "Public Methods"

    Private Const BrightnessThreshold As Integer = 220

    Public Function Convert(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object Implements IValueConverter.Convert
        Dim preColor = DirectCast(value, Color)
        ' Color.Empty yields a transparent brush instead of a stroke.
        If preColor = color.Empty Then
            Return color.Transparent.ToSolidColorBrush
        End If

        ' Weighted luminance on the 0 to 255 scale. White gives 255 and yellow (255,255,0) gives
        ' about 236.6, both above 220, so both become black; pure red gives about 54.2 and is
        ' kept.
        Dim brightness As Double = 0.2126 * preColor.R + 0.7152 * preColor.G + 0.0722 * preColor.B

        If brightness > BrightnessThreshold Then
            Return StrokeColor.ToSolidColorBrush
        End If

        Return preColor.ToSolidColorBrush
    End Function

    Public Function ConvertBack(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        Throw New Exception
    End Function

    #End Region
End Class
End Namespace
