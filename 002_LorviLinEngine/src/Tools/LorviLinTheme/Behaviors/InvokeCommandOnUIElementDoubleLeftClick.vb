' Runs a bound command with a bound parameter when the attached element receives a left-button
' double click. The behavior's own IsEnabled switch gates the command, separately from the
' element's own enablement.
Imports System.Windows
Imports System.Windows.Input
Imports System.Windows.Interactivity

Namespace Tools.LorviLinTheme.Behaviors
    Public Class InvokeCommandOnUIElementDoubleLeftClick
        Inherits Behavior(Of UIElement)

        ''' <summary>
        ''' Defaults to True; setting it False suppresses the command without detaching the
        ''' behavior.
        ''' </summary>
        Public Shared ReadOnly IsEnabledProperty As DependencyProperty = DependencyProperty.Register("IsEnabled", GetType(Boolean), GetType(InvokeCommandOnUIElementDoubleLeftClick), New PropertyMetadata(True))
        Public Shared ReadOnly DoubleClickCommandProperty As DependencyProperty = DependencyProperty.Register("DoubleClickCommand", GetType(ICommand), GetType(InvokeCommandOnUIElementDoubleLeftClick), New PropertyMetadata(Nothing))
        ''' <summary>
        ''' Passed unchanged to Execute; it is Nothing when unbound.
        ''' </summary>
        Public Shared ReadOnly DoubleClickCommandParamProperty As DependencyProperty = DependencyProperty.Register("DoubleClickCommandParam", GetType(Object), GetType(InvokeCommandOnUIElementDoubleLeftClick), New PropertyMetadata(Nothing))

        Public Property IsEnabled() As Boolean
            Get
                Return DirectCast(GetValue(IsEnabledProperty), Boolean)
            End Get
            Set(ByVal value As Boolean)
                SetValue(IsEnabledProperty, value)
            End Set
        End Property

        Public Property DoubleClickCommand() As ICommand
            Get
                Return DirectCast(GetValue(DoubleClickCommandProperty), ICommand)
            End Get
            Set(ByVal value As ICommand)
                SetValue(DoubleClickCommandProperty, value)
            End Set
        End Property

        Public Property DoubleClickCommandParam() As Object
            Get
                Return GetValue(DoubleClickCommandParamProperty)
            End Get
            Set(ByVal value As Object)
                SetValue(DoubleClickCommandParamProperty, value)
            End Set
        End Property

        Protected Overrides Sub OnAttached()
            ' UIElement has no double-click event, so the left-button down event is used together
            ' with its ClickCount.
            AddHandler AssociatedObject.MouseLeftButtonDown, AddressOf OnMouseDoubleClick
        End Sub

        Protected Overrides Sub OnDetaching()
            RemoveHandler AssociatedObject.MouseLeftButtonDown, AddressOf OnMouseDoubleClick
        End Sub

        Private Sub OnMouseDoubleClick(sender As Object, e As MouseButtonEventArgs)
            ' ClickCount counts rapid successive presses: 1 for a single click, 2 for a double
            ' click, 3 for a triple. Because the test is >= 2, a triple click runs the command a
            ' second time. Both the count and IsEnabled must pass.
            If Not (e.ClickCount >= 2 AndAlso IsEnabled) Then Return
            DoubleClickCommand.Execute(DoubleClickCommandParam)
        End Sub
    End Class
End Namespace
