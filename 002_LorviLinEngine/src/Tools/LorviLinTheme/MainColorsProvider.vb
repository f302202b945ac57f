Imports System.Reflection
Imports System.Windows.Media

Namespace Tools.LorviLinTheme
    ''' <summary>
    ''' The theme colors of the add-in's screens: colors from their hex code, and the name under
    ''' which the design system shows a theme color.
    ''' </summary>
    Public NotInheritable Class MainColorsProvider

        ''' <summary>
        ''' The main color at its standard intensity, the accent of the add-in's screens.
        ''' </summary>
        Public Shared ReadOnly MainNormalColor As Color = GetColor("#D24726")

        Private Sub New()
        End Sub

        ''' <summary>
        ''' The color of a code such as "#3e3e3e" or "#FF3E3E3E".
        ''' </summary>
        Public Shared Function GetColor(hex As String) As Color
            Return DirectCast(ColorConverter.ConvertFromString(hex), Color)
        End Function

        ''' <summary>
        ''' The name of the theme color that the code stands for, such as "Black90"; for any other
        ''' color its code without '#' and alpha, such as "3E3E3F".
        ''' </summary>
        Public Shared Function GetColorCode(hex As String) As String
            Dim color = GetColor(hex)
            Dim themeColor = GetType(MainColorsProvider).GetFields(BindingFlags.Public Or BindingFlags.Static).
                Concat(GetType(GreyColorsProvider).GetFields(BindingFlags.Public Or BindingFlags.Static)).
                FirstOrDefault(Function(field) field.FieldType Is GetType(Color) AndAlso DirectCast(field.GetValue(Nothing), Color) = color)
            Return If(themeColor?.Name, $"{color.R:X2}{color.G:X2}{color.B:X2}")
        End Function
    End Class
End Namespace
