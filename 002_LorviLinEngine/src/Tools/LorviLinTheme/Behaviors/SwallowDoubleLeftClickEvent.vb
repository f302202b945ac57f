' Marks left-button presses with a ClickCount of 2 or more as handled, so later handlers on the
' route ignore double clicks on the attached element while single clicks pass.
Imports System.Windows
Imports System.Windows.Input
Imports System.Windows.Interactivity

Namespace Tools.LorviLinTheme.Behaviors
    Public Class SwallowDoubleLeftClickEvent
        Inherits Behavior(Of UIElement)

        Protected Overrides Sub OnAttached()
            AddHandler AssociatedObject.MouseLeftButtonDown, AddressOf SwallowDoubleLeftClick
        End Sub

        Protected Overrides Sub OnDetaching()
            RemoveHandler AssociatedObject.MouseLeftButtonDown, AddressOf SwallowDoubleLeftClick
        End Sub

        ''' <summary>
        ''' Needs no instance state, so it can be Shared and still be attached per element.
        ''' </summary>
        Private Shared Sub SwallowDoubleLeftClick(sender As Object, e As MouseButtonEventArgs)
            If e.ClickCount < 2 Then
                Exit Sub
            End If

            e.Handled = True
        End Sub
    End Class
End Namespace
