' Runs a bound command whenever a mouse button is released over the attached element, passing no
' parameter.
Imports System.Windows
Imports System.Windows.Input
Imports System.Windows.Interactivity

Namespace Tools.LorviLinTheme.Behaviors
    Public Class CommandOnMouseUp
        Inherits Behavior(Of FrameworkElement)

        Public Shared ReadOnly CommandProperty As DependencyProperty = DependencyProperty.Register("Command", GetType(ICommand), GetType(CommandOnMouseUp), New PropertyMetadata(Nothing))

        Public Property Command() As ICommand
            Get
                Return DirectCast(GetValue(CommandProperty), ICommand)
            End Get
            Set(ByVal value As ICommand)
                SetValue(CommandProperty, value)
            End Set
        End Property

        Protected Overrides Sub OnAttached()
            AddHandler AssociatedObject.MouseUp, AddressOf OnMouseUp
        End Sub

        Protected Overrides Sub OnDetaching()
            RemoveHandler AssociatedObject.MouseUp, AddressOf OnMouseUp
        End Sub

        Private Sub OnMouseUp(sender As Object, e As Input.MouseEventArgs)
            ' This fires for any mouse button, since MouseUp is not filtered by button here. The
            ' parameter is always Nothing, so the command cannot tell which element or button
            ' triggered it.
            Command.Execute(Nothing)
        End Sub
    End Class
End Namespace
