' Raises a bindable HasFocus flag to True when the attached TextBox gains keyboard focus. Nothing
' here sets it back to False, so resetting is left to whatever the flag is bound to.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Interactivity

Namespace Tools.LorviLinTheme.Behaviors
    Public Class SetBooleanOnFocus
        Inherits Behavior(Of TextBox)

        Public Shared ReadOnly HasFocusProperty As DependencyProperty = DependencyProperty.Register("HasFocus", GetType(Boolean), GetType(SetBooleanOnFocus), New PropertyMetadata(False))

        Public Property HasFocus() As Boolean
            Get
                Return CBool(GetValue(HasFocusProperty))
            End Get
            Set(ByVal value As Boolean)
                SetValue(HasFocusProperty, value)
            End Set
        End Property

        Protected Overrides Sub OnAttached()
            AddHandler AssociatedObject.GotKeyboardFocus, AddressOf OnGetKeyboardFocus
        End Sub

        Protected Overrides Sub OnDetaching()
            RemoveHandler AssociatedObject.GotKeyboardFocus, AddressOf OnGetKeyboardFocus
        End Sub

        Private Sub OnGetKeyboardFocus(sender As Object, e As KeyboardFocusChangedEventArgs)
            ' GotKeyboardFocus also bubbles from elements inside the TextBox; this check counts
            ' only focus held by the TextBox itself.
            If AssociatedObject.IsKeyboardFocused Then
                HasFocus = True
            End If
        End Sub
    End Class
End Namespace
