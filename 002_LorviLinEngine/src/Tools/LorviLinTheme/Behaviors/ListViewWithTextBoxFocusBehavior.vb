' Lets keyboard input move focus from a companion TextBox into the attached ListView, landing on
' its first item. A global KeyboardHook reports key presses; while the TextBox is focused, the
' first item container receives focus. The _listViewFocused flag records the focus state seen at
' that press, and the list's PreviewKeyDown reads it to stop a Down key from skipping past the
' first item. The hook subscribes on Loaded and is released on Unloaded or detach.
Imports LorviLin.Engine.Excel.Hooks
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Interactivity
Imports Keys = System.Windows.Forms.Keys

Namespace Tools.LorviLinTheme.Behaviors
    Public Class ListViewWithTextBoxFocusBehavior
        Inherits Behavior(Of ListView)

        Private ReadOnly _keyboardHook As New KeyboardHook
        ''' <summary>
        ''' True when the TextBox lacked focus at the last hooked key press; starts False.
        ''' </summary>
        Private _listViewFocused As Boolean
        Public Shared ReadOnly TextBoxProperty As DependencyProperty = DependencyProperty.Register("TextBox", GetType(TextBox), GetType(ListViewWithTextBoxFocusBehavior), New PropertyMetadata(Nothing))

        Public Property TextBox() As TextBox
            Get
                Return CType(GetValue(TextBoxProperty), TextBox)
            End Get
            Set(ByVal value As TextBox)
                SetValue(TextBoxProperty, value)
            End Set
        End Property

        Protected Overrides Sub OnAttached()
            AddHandler AssociatedObject.Loaded, AddressOf OnLoaded
            AddHandler AssociatedObject.PreviewKeyDown, AddressOf DoNotSkipFirstListViewItemOnKeyDown
            AddHandler AssociatedObject.Unloaded, AddressOf OnUnloaded
        End Sub

        Private Sub OnUnloaded(sender As Object, e As RoutedEventArgs)
            RemoveHandlers()
        End Sub

        Protected Overrides Sub OnDetaching()
            RemoveHandlers()
        End Sub

        Private Sub RemoveHandlers()
            RemoveHandler AssociatedObject.Loaded, AddressOf OnLoaded
            RemoveHandler _keyboardHook.KeyPressed, AddressOf OnKeyPressed
            RemoveHandler AssociatedObject.PreviewKeyDown, AddressOf DoNotSkipFirstListViewItemOnKeyDown
            _keyboardHook.Clear()
        End Sub

        Private Sub OnLoaded(sender As Object, e As RoutedEventArgs)
            AddHandler _keyboardHook.KeyPressed, AddressOf OnKeyPressed
        End Sub

        ''' <summary>
        ''' While the flag is False, meaning focus was just handed over from the TextBox, a Down
        ''' arrow is marked handled. This keeps the list from advancing selection from the first
        ''' item to the second. Other keys pass through, and once the flag is True every key reaches
        ''' the list normally.
        ''' </summary>
        Private Sub DoNotSkipFirstListViewItemOnKeyDown(sender As Object, e As KeyEventArgs)
            If _listViewFocused Then
                Return
            End If

            If e.Key <> Key.Down Then
                Return
            End If

            e.Handled = True
        End Sub

        Private Sub OnKeyPressed(pressedKey As Keys)
            If AssociatedObject.Items.Count = 0 Then
                Return
            End If

            Dim firstElement = AssociatedObject.Items(0)
            ' Containers exist only once generated; an unrealized first item returns Nothing and
            ' the press is ignored.
            Dim firstListViewItem As ListViewItem = TryCast(AssociatedObject.ItemContainerGenerator.ContainerFromItem(firstElement), ListViewItem)

            If firstListViewItem Is Nothing Then
                Return
            End If

            _listViewFocused = Not TextBox.IsFocused

            If TextBox.IsFocused Then
                firstListViewItem.Focus()
            End If
        End Sub
    End Class
End Namespace
