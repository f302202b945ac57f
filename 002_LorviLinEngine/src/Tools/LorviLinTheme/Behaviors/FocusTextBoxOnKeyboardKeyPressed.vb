' Moves keyboard focus to the attached TextBox whenever the KeyboardHook reports a key press,
' except for keys listed in ExcludedKeys. The hook subscription is made only once the box is
' loaded. It is dropped, along with a Clear of the hook, when the box unloads or the behavior
' detaches.
Imports LorviLin.Engine.Excel.Hooks
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Interactivity
Imports Keys = System.Windows.Forms.Keys

Namespace Tools.LorviLinTheme.Behaviors
    Public Class FocusTextBoxOnKeyboardKeyPressed
        Inherits Behavior(Of TextBox)

        Private ReadOnly _keyboardHook As New KeyboardHook
        ''' <summary>
        ''' System.Windows.Forms key codes whose presses leave focus where it is, compared by value
        ''' against each key the hook reports.
        ''' </summary>
        Public Shared ReadOnly ExcludedKeysProperty As DependencyProperty = DependencyProperty.Register("ExcludedKeys", GetType(List(Of Keys)), GetType(FocusTextBoxOnKeyboardKeyPressed), New PropertyMetadata(New List(Of Keys)()))

        Public Property ExcludedKeys() As List(Of Keys)
            Get
                Return CType(GetValue(ExcludedKeysProperty), List(Of Keys))
            End Get
            Set(ByVal value As List(Of Keys))
                SetValue(ExcludedKeysProperty, value)
            End Set
        End Property

        Protected Overrides Sub OnAttached()
            AddHandler AssociatedObject.Loaded, AddressOf OnLoaded
            AddHandler AssociatedObject.Unloaded, AddressOf OnUnloaded
        End Sub

        Private Sub OnUnloaded(sender As Object, e As RoutedEventArgs)
            RemoveHandlers()
        End Sub

        Protected Overrides Sub OnDetaching()
            RemoveHandlers()
        End Sub

        ''' <summary>
        ''' Shared by Unloaded and OnDetaching so both paths release the hook the same way.
        ''' </summary>
        Private Sub RemoveHandlers()
            RemoveHandler AssociatedObject.Loaded, AddressOf OnLoaded
            RemoveHandler _keyboardHook.KeyPressed, AddressOf FocusTextBox
            _keyboardHook.Clear()
        End Sub

        Private Sub OnLoaded(sender As Object, e As RoutedEventArgs)
            AddHandler _keyboardHook.KeyPressed, AddressOf FocusTextBox
        End Sub

        ''' <summary>
        ''' Called with the key the hook reports; any key not in ExcludedKeys pulls focus into the
        ''' box.
        ''' </summary>
        Private Sub FocusTextBox(key As Keys)
            If ExcludedKeys.Contains(key) Then
                Exit Sub
            End If
            AssociatedObject.Focus()
        End Sub
    End Class
End Namespace
