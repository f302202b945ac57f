' Adds a text wrapping mode and a border padding that text box templates can read from any
' UIElement. Both are registered with Register under this class rather than RegisterAttached, and
' are reached through the shared Set/Get pairs.
Imports System.Windows

Namespace Tools.LorviLinTheme
Public Class TextBoxAttachedProperties
    Inherits DependencyObject

    ''' <summary>
    ''' No metadata, so an unset element reads the enum's zero value.
    ''' </summary>
    Public Shared ReadOnly TextWrappingProperty As DependencyProperty = _
        DependencyProperty.Register("TextWrapping", GetType(TextWrapping), GetType(TextBoxAttachedProperties))

    Public Shared Sub SetTextWrapping(element As UIElement, value As TextWrapping)
        element.SetValue(TextWrappingProperty, value)
    End Sub

    Public Shared Function GetTextWrapping(element As UIElement) As TextWrapping
        Return element.GetValue(TextWrappingProperty)
    End Function


    ''' <summary>
    ''' Defaults to a uniform Thickness of 2, so an unset element gets 2 on each side.
    ''' </summary>
    Public Shared ReadOnly BorderPaddingProperty As DependencyProperty = _
        DependencyProperty.Register("BorderPadding", GetType(Thickness), GetType(TextBoxAttachedProperties),
                                    new PropertyMetadata(New Thickness(2)))

    Public Shared Sub SetBorderPadding(element As UIElement, value As Thickness)
        element.SetValue(BorderPaddingProperty, value)
    End Sub

    Public Shared Function GetBorderPadding(element As UIElement) As Thickness
        Return element.GetValue(BorderPaddingProperty)
    End Function

End Class
End Namespace
