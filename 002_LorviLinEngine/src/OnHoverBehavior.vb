' Exposes a bindable IsBeingHovered flag that follows the pointer over the attached element.
' MouseEnter sets it to True and MouseLeave sets it to False. Both handlers are hooked when the
' behavior attaches and unhooked when it detaches.
Imports System.Windows
Imports System.Windows.Input
Imports System.Windows.Interactivity

Public Class OnHoverBehavior
    Inherits Behavior(Of FrameworkElement)

    ''' <summary>
    ''' Starts as False until the first mouse enter.
    ''' </summary>
    Public Shared ReadOnly IsBeingHoveredProperty As DependencyProperty =
            DependencyProperty.Register("IsBeingHovered", GetType(Boolean),
                                       GetType(OnHoverBehavior), New PropertyMetadata(False))

    Public Property IsBeingHovered As Boolean
        Get
            Return DirectCast(GetValue(IsBeingHoveredProperty), Boolean)
        End Get
        Set(ByVal value As Boolean)
            SetValue(IsBeingHoveredProperty, value)
        End Set
    End Property

    Protected Overrides Sub OnAttached()
        AddHandler AssociatedObject.MouseEnter, AddressOf OnMouseEnter
        AddHandler AssociatedObject.MouseLeave, AddressOf OnMouseLeave
    End Sub

    Protected Overrides Sub OnDetaching()
        RemoveHandler AssociatedObject.MouseEnter, AddressOf OnMouseEnter
        RemoveHandler AssociatedObject.MouseLeave, AddressOf OnMouseLeave
    End Sub

    Private Sub OnMouseEnter(ByVal sender As Object, ByVal e As MouseEventArgs)
        IsBeingHovered = True
    End Sub

    Private Sub OnMouseLeave(ByVal sender As Object, ByVal e As MouseEventArgs)
        IsBeingHovered = False
    End Sub
End Class
