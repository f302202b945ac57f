' Closes the window it is attached to when the CloseTrigger property becomes True. A view model
' can then request closing through a binding, without holding a reference to the window.
Imports System.Windows
Imports System.Windows.Interactivity

Namespace Tools.LorviLinTheme.Behaviors
Public Class CloseWindowBehavior
  Inherits Behavior(Of Window)

  Public Shared ReadOnly CloseTriggerProperty As DependencyProperty =
      DependencyProperty.Register("CloseTrigger", GetType(Boolean), GetType(CloseWindowBehavior),
                                  New PropertyMetadata(False, AddressOf OnCloseTriggerChanged))

  Public Property CloseTrigger As Boolean
    Get
      Return CBool(GetValue(CloseTriggerProperty))
    End Get
    Set(value As Boolean)
      SetValue(CloseTriggerProperty, value)
    End Set
  End Property

  Private Shared Sub OnCloseTriggerChanged(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
    Dim behavior As CloseWindowBehavior = TryCast(d, CloseWindowBehavior)
    If behavior IsNot Nothing Then
      behavior.OnCloseTriggerChanged()
    End If
  End Sub

  ''' <summary>
  ''' This runs only when the value actually changes. A trigger left at True must go back to False
  ''' before it can close the window again.
  ''' </summary>
  Private Sub OnCloseTriggerChanged()
    If CloseTrigger Then
      AssociatedObject.Close()
    End If
  End Sub
End Class
End Namespace
