' Layout constants for hover popup windows. The image width is derived from the window width.
Imports System.Windows

Namespace Tools.LorviLinTheme.Windows.Popup
    Friend Class HoverPopupConstants

        Public Const WindowWidth As Double = 600
        Private Const WindowPaddingValue As Integer = 10
        Private Const WindowImagePaddingValue As Integer = 10
        Private Const WindowImageBorderValue As Integer = 1

        Public Shared ReadOnly WindowPadding As Thickness = New Thickness(WindowPaddingValue)

        Public Shared ReadOnly WindowImagePadding As Thickness = New Thickness(WindowImagePaddingValue)

        Public Shared ReadOnly WindowImageBorder As Thickness = New Thickness(WindowImageBorderValue)

        ''' <summary>
        ''' Subtracts the padding, image padding and border on both sides: 600 − 20 − 20 − 2 = 558.
        ''' </summary>
        Public Const WindowImageWidth As Integer = WindowWidth - 2 * WindowPaddingValue - 2 * WindowImagePaddingValue - 2 * WindowImageBorderValue
    End Class
End Namespace
