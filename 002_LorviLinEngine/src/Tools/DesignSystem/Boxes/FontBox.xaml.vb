' Describes a sample text block's typography for display: Font joins its family and pixel size,
' and ColorCode resolves its foreground through the theme's main color provider. Every getter here
' reads TextBlock, so it must be set first.
Imports System.Windows.Controls
Imports System.Windows.Markup
Imports LorviLin.Engine.Tools.LorviLinTheme

Namespace Tools.DesignSystem.Boxes
<ContentProperty("TextBlock")>
Public Class FontBox

    Public Property FontName As String
    Public Property TextBlock As TextBlock

    Private ReadOnly Property Family As String
        Get
            Dim familyName = TextBlock.FontFamily.ToString()
            Return familyName

        End Get
    End Property

    Public ReadOnly Property Font As String
        Get
            ' For example, family Segoe UI at size 14 gives "Segoe UI 14px".
            Return $"{Family} {Size}px"
        End Get
    End Property

    Private ReadOnly Property Size As Double
        Get
            Dim fontSize = TextBlock.FontSize
            Return fontSize

        End Get
    End Property

    Public ReadOnly Property ColorCode() As String
        Get
            Dim hex = TextBlock.Foreground.ToString()

            'To correct a bug in Excel Ribbon in office ribbon it randomly puts a black color 
            If hex = "#FF000000" Then
                ' An opaque black foreground is reported as this fixed code and never reaches the
                ' provider.
                Return "D9D9D9"
            End If

            ' We check if main theme color
            Return LorviLinTheme.MainColorsProvider.GetColorCode(hex)

        End Get
    End Property

End Class
End Namespace
