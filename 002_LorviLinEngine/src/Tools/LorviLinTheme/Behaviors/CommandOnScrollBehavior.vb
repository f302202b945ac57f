' Turns mouse-wheel movement over the attached element into one of two bound commands, chosen by
' scroll direction. Each wheel event runs at most one command, and either command may be left
' unset to ignore that direction.
Imports System.Windows
Imports System.Windows.Input
Imports System.Windows.Interactivity

Namespace Tools.LorviLinTheme.Behaviors
    Public Class CommandOnScrollBehavior
        Inherits Behavior(Of FrameworkElement)

        Public Shared ReadOnly CommandOnScrollUpProperty As DependencyProperty = DependencyProperty.Register("CommandOnScrollUp", GetType(ICommand), GetType(CommandOnScrollBehavior), New PropertyMetadata(Nothing))
        Public Shared ReadOnly CommandOnScrollDownProperty As DependencyProperty = DependencyProperty.Register("CommandOnScrollDown", GetType(ICommand), GetType(CommandOnScrollBehavior), New PropertyMetadata(Nothing))

        Public Property CommandOnScrollUp() As ICommand
            Get
                Return DirectCast(GetValue(CommandOnScrollUpProperty), ICommand)
            End Get
            Set(ByVal value As ICommand)
                SetValue(CommandOnScrollUpProperty, value)
            End Set
        End Property

        Public Property CommandOnScrollDown() As ICommand
            Get
                Return DirectCast(GetValue(CommandOnScrollDownProperty), ICommand)
            End Get
            Set(ByVal value As ICommand)
                SetValue(CommandOnScrollDownProperty, value)
            End Set
        End Property

        Protected Overrides Sub OnAttached()
            AddHandler AssociatedObject.MouseWheel, AddressOf OnScroll
        End Sub

        Protected Overrides Sub OnDetaching()
            RemoveHandler AssociatedObject.MouseWheel, AddressOf OnScroll
        End Sub

        ''' <summary>
        ''' Direction comes from the sign of Delta. One notch away from the user usually gives +120
        ''' and runs CommandOnScrollUp; toward the user gives -120 and runs CommandOnScrollDown. A
        ''' zero delta matches neither branch, and a missing command for the detected direction
        ''' means nothing happens. The command runs once per event regardless of magnitude, so a
        ''' delta of 240 still triggers a single Execute.
        ''' </summary>
        Private Sub OnScroll(sender As Object, e As MouseWheelEventArgs)
            If e.Delta > 0 AndAlso CommandOnScrollUp IsNot Nothing Then
                CommandOnScrollUp.Execute(Nothing)
            ElseIf e.Delta < 0 AndAlso CommandOnScrollDown IsNot Nothing Then
                CommandOnScrollDown.Execute(Nothing)
            End If
        End Sub
    End Class
End Namespace
