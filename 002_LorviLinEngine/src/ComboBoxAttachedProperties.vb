' Registers a Boolean attached dependency property, ShowCrossButton, that any UIElement can carry,
' with the shared Get/Set wrappers WPF needs for attached-property syntax.
Imports System.Windows

Public Class ComboBoxAttachedProperties
    Inherits DependencyObject

    Public Shared ReadOnly ShowCrossButtonProperty As DependencyProperty = DependencyProperty.RegisterAttached(
        "ShowCrossButton",
        GetType(Boolean),
        GetType(ComboBoxAttachedProperties))

    Public Shared Sub SetShowCrossButton(element As UIElement, value As Boolean)
        element.SetValue(ShowCrossButtonProperty, value)
    End Sub

    Public Shared Function GetShowCrossButton(element As UIElement) As Boolean
        ' An element that never had the value set returns False, the Boolean default.
        Return CBool(element.GetValue(ShowCrossButtonProperty))
    End Function
End Class
