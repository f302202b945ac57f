' Holds a named brush and reports its color code as resolved by the theme's main color provider.
Imports System.Windows.Media

Namespace Tools.DesignSystem.Boxes
Public Class ColorBox

    Public Property ColorBackground As SolidColorBrush
    Public Property ColorName As String

    Public ReadOnly Property ColorCode() As String
        Get
            ' Reading this with no brush set throws.
            Dim hex = ColorBackground.ToString()

            ' We check if main theme color
            Return LorviLinTheme.MainColorsProvider.GetColorCode(hex)

        End Get
    End Property

End Class
End Namespace
