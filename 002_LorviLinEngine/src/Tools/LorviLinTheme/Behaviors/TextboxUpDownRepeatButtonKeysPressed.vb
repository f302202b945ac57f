' Makes the Up and Down arrow keys in the attached TextBox act like presses of two RepeatButtons.
' Key down raises the button's Click and marks it pressed, and key up clears the pressed state, so
' the buttons look held while the key is held. Holding a key auto-repeats key down, which gives
' one Click per repeat.
Imports System.Reflection
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Windows.Input
Imports System.Windows.Interactivity

Namespace Tools.LorviLinTheme.Behaviors
    Public Class TextboxUpDownRepeatButtonKeysPressed
        Inherits Behavior(Of TextBox)

        Public Shared ReadOnly ButtonUpProperty As DependencyProperty = DependencyProperty.Register("ButtonUp", GetType(RepeatButton), GetType(TextboxUpDownRepeatButtonKeysPressed), New PropertyMetadata(Nothing))
        Public Shared ReadOnly ButtonDownProperty As DependencyProperty = DependencyProperty.Register("ButtonDown", GetType(RepeatButton), GetType(TextboxUpDownRepeatButtonKeysPressed), New PropertyMetadata(Nothing))

        Public Property ButtonUp() As RepeatButton
            Get
                Return CType(GetValue(ButtonUpProperty), RepeatButton)
            End Get
            Set(ByVal value As RepeatButton)
                SetValue(ButtonUpProperty, value)
            End Set
        End Property

        Public Property ButtonDown() As RepeatButton
            Get
                Return CType(GetValue(ButtonDownProperty), RepeatButton)
            End Get
            Set(ByVal value As RepeatButton)
                SetValue(ButtonDownProperty, value)
            End Set
        End Property

        Protected Overrides Sub OnAttached()
            AddHandler AssociatedObject.PreviewKeyDown, AddressOf NumberSelectorTextBox_PreviewKeyDown
            AddHandler AssociatedObject.PreviewKeyUp, AddressOf NumberSelectorTextBox_PreviewKeyUp
        End Sub

        Protected Overrides Sub OnDetaching()
            RemoveHandler AssociatedObject.PreviewKeyDown, AddressOf NumberSelectorTextBox_PreviewKeyDown
            RemoveHandler AssociatedObject.PreviewKeyUp, AddressOf NumberSelectorTextBox_PreviewKeyUp
        End Sub

        ''' <summary>
        ''' Up and Down are checked separately and the event is not marked handled, so the TextBox
        ''' still receives the arrow. Any other key passes untouched.
        ''' </summary>
        Private Sub NumberSelectorTextBox_PreviewKeyDown(sender As Object, e As KeyEventArgs)
            If e.Key = Key.Up Then
                SetRepeatButtonIsPressed(ButtonUp, True)
            End If

            If e.Key = Key.Down Then
                SetRepeatButtonIsPressed(ButtonDown, True)
            End If
        End Sub

        Private Sub NumberSelectorTextBox_PreviewKeyUp(sender As Object, e As KeyEventArgs)
            If e.Key = Key.Up Then
                SetRepeatButtonIsPressed(ButtonUp, False)
            End If

            If e.Key = Key.Down Then
                SetRepeatButtonIsPressed(ButtonDown, False)
            End If
        End Sub

        ''' <summary>
        ''' IsPressed has only a protected setter on ButtonBase, so it is reached through reflection
        ''' to drive the button's pressed look without real mouse input. A Click is raised only on
        ''' press, never on release.
        ''' </summary>
        Private Shared Sub SetRepeatButtonIsPressed(targetButton As RepeatButton, isPressed As Boolean)
            If isPressed Then
                targetButton.RaiseEvent(New RoutedEventArgs(ButtonBase.ClickEvent))
            End If

            GetType(Button).GetMethod("set_IsPressed", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(targetButton, New Object() {isPressed})
        End Sub
    End Class
End Namespace
