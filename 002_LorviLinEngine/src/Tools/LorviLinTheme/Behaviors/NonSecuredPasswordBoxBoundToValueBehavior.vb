' Keeps a PasswordBox's Password and a bindable string Value in step in both directions, since
' Password is not a dependency property and cannot be bound. Changes to Value flow through
' OnValueChanged into the box, and PasswordChanged writes back into Value. Equality checks on each
' side stop the two updates from feeding each other endlessly.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Interactivity

Namespace Tools.LorviLinTheme.Behaviors
    Public Class NonSecuredPasswordBoxBoundToValueBehavior
        Inherits Behavior(Of PasswordBox)

        Public Shared ReadOnly ValueProperty As DependencyProperty = DependencyProperty.Register("Value", GetType(String), GetType(NonSecuredPasswordBoxBoundToValueBehavior), New PropertyMetadata(String.Empty, AddressOf OnValueChanged))

        Public Property Value() As String
            Get
                Return DirectCast(GetValue(ValueProperty), String)
            End Get
            Set(ByVal value As String)
                SetValue(ValueProperty, value)
            End Set
        End Property

        Private Shared Sub OnValueChanged(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
            Dim passwordBehavior As NonSecuredPasswordBoxBoundToValueBehavior = TryCast(d, NonSecuredPasswordBoxBoundToValueBehavior)
            If passwordBehavior Is Nothing Then
                Exit Sub
            End If

            Dim newPassword As String = TryCast(e.NewValue, String)
            passwordBehavior.UpdatePasswordFromSource(newPassword)
        End Sub

        Private Sub UpdatePasswordFromSource(newPassword As String)
            ' Writing Password raises PasswordChanged, which sets Value; the update then reaches
            ' this check again with an equal string and stops. VB string equality treats Nothing
            ' as "", so a Nothing Value against an empty box also stops here.
            If newPassword = AssociatedObject.Password Then
                Exit Sub
            End If

            AssociatedObject.Password = newPassword
        End Sub

        Protected Overrides Sub OnAttached()
            AddHandler AssociatedObject.PasswordChanged, AddressOf OnPasswordChangedUpdateSource
        End Sub

        Protected Overrides Sub OnDetaching()
            RemoveHandler AssociatedObject.PasswordChanged, AddressOf OnPasswordChangedUpdateSource
        End Sub

        Private Sub OnPasswordChangedUpdateSource(sender As Object, e As RoutedEventArgs)
            Dim password As String = AssociatedObject.Password
            ' Same guard on the return path, so only a real difference is written to Value.
            If Value = password Then
                Exit Sub
            End If

            Value = password
        End Sub
    End Class
End Namespace
