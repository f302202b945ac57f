' Debounces typing in the attached TextBox: each text change restarts a DispatcherTimer, and the
' bound command runs only after Delay milliseconds pass with no further change. The single _timer
' field is shared by the text-change, restart and tick paths, so at most one pending timer is
' subscribed at a time.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Interactivity
Imports System.Windows.Threading

Namespace Tools.LorviLinTheme.Behaviors
    Public Class CommandOnTextChangedBehavior
        Inherits Behavior(Of TextBox)

        ''' <summary>
        ''' Holds the pending countdown; it is Nothing until the first text change.
        ''' </summary>
        Private _timer As DispatcherTimer
        Public Shared ReadOnly CommandProperty As DependencyProperty = DependencyProperty.Register("Command", GetType(ICommand), GetType(CommandOnTextChangedBehavior), New PropertyMetadata(Nothing, AddressOf OnCommandChanged))
        ''' <summary>
        ''' Milliseconds of quiet required before the command runs, defaulting to 1000.
        ''' </summary>
        Public Shared ReadOnly DelayProperty As DependencyProperty = DependencyProperty.Register("Delay", GetType(Integer), GetType(CommandOnTextChangedBehavior), New PropertyMetadata(1000, AddressOf OnDelayChanged))

        Private Shared Sub OnCommandChanged(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
            CType(d, CommandOnTextChangedBehavior).Command = CType(e.NewValue, ICommand)
        End Sub

        Public Property Command() As ICommand
            Get
                Return DirectCast(GetValue(CommandProperty), ICommand)
            End Get
            Set(ByVal value As ICommand)
                SetValue(CommandProperty, value)
            End Set
        End Property

        Private Shared Sub OnDelayChanged(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
            CType(d, CommandOnTextChangedBehavior).Delay = DirectCast(e.NewValue, Integer)
        End Sub

        Public Property Delay() As Integer
            Get
                Return DirectCast(GetValue(DelayProperty), Integer)
            End Get
            Set(ByVal value As Integer)
                SetValue(DelayProperty, value)
            End Set
        End Property

        ''' <summary>
        ''' Clearing first detaches the old timer. Typing "a", "b" and "c" 200 ms apart starts three
        ''' timers, but only the last one, started at "c", reaches its tick about 1000 ms later.
        ''' </summary>
        Private Sub OnTextChanged(sender As Object, e As TextChangedEventArgs)
            ClearTimer()
            SetAndStartNewTimer()
        End Sub

        Private Sub SetAndStartNewTimer()
            _timer = New DispatcherTimer
            ' Delay is read when the timer is created, so a new value applies from the next text
            ' change.
            _timer.Interval = TimeSpan.FromMilliseconds(Delay)
            AddHandler _timer.Tick, AddressOf InvokeCommand
            _timer.Start()
        End Sub

        Private Sub ClearTimer()
            If _timer IsNot Nothing Then
                _timer.Stop()
                RemoveHandler _timer.Tick, AddressOf InvokeCommand
            End If
        End Sub

        Protected Overrides Sub OnAttached()
            AddHandler AssociatedObject.TextChanged, AddressOf OnTextChanged
        End Sub

        Protected Overrides Sub OnDetaching()
            RemoveHandler AssociatedObject.TextChanged, AddressOf OnTextChanged
        End Sub

        ''' <summary>
        ''' Calling ClearTimer after Execute stops the timer, so one burst of typing triggers the
        ''' command once rather than once every interval.
        ''' </summary>
        Private Sub InvokeCommand(sender As Object, e As EventArgs)
            Command.Execute(Nothing)
            ClearTimer()
        End Sub
    End Class
End Namespace
