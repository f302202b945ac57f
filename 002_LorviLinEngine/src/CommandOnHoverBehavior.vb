' Runs a bound command once the pointer has stayed over an element for a set delay. Mouse enter
' builds a fresh DispatcherTimer with an interval of Delay milliseconds. Its Tick executes Command
' and stops the timer, so the command fires at most once per hover. Mouse leave stops the timer
' early, so leaving before the delay cancels the call. The handlers are hooked in OnAttached and
' unhooked in OnDetaching.
Imports System.Windows
Imports System.Windows.Input
Imports System.Windows.Interactivity
Imports System.Windows.Threading

Public Class CommandOnHoverBehavior
    Inherits Behavior(Of FrameworkElement)

    ''' <summary>
    ''' Defaults to Nothing, and the timer tick calls Execute on it without a null check, so a
    ''' command must be bound before any hover lasts the full delay.
    ''' </summary>
    Public Shared ReadOnly CommandProperty As DependencyProperty =
            DependencyProperty.Register("Command", GetType(ICommand),
                                       GetType(CommandOnHoverBehavior),
                                       New PropertyMetadata(Nothing,
                                                           AddressOf OnCommandChanged))

    Private Shared Sub OnCommandChanged(ByVal d As DependencyObject,
                                        ByVal e As DependencyPropertyChangedEventArgs)
        Dim behavior = CType(d, CommandOnHoverBehavior)
        behavior.Command = CType(e.NewValue, ICommand)
    End Sub

    Public Property Command As ICommand
        Get
            Return CType(GetValue(CommandProperty), ICommand)
        End Get
        Set(ByVal value As ICommand)
            SetValue(CommandProperty, value)
        End Set
    End Property

    ''' <summary>
    ''' Delay is in milliseconds, and the default of 1000 means a one-second hover.
    ''' </summary>
    Public Shared ReadOnly DelayProperty As DependencyProperty =
            DependencyProperty.Register("Delay", GetType(Integer),
                                       GetType(CommandOnHoverBehavior),
                                       New PropertyMetadata(1000,
                                                           AddressOf OnDelayChanged))

    Private Shared Sub OnDelayChanged(ByVal d As DependencyObject,
                                      ByVal e As DependencyPropertyChangedEventArgs)
        Dim behavior = CType(d, CommandOnHoverBehavior)
        behavior.Delay = DirectCast(e.NewValue, Integer)
    End Sub

    Public Property Delay As Integer
        Get
            Return DirectCast(GetValue(DelayProperty), Integer)
        End Get
        Set(ByVal value As Integer)
            SetValue(DelayProperty, value)
        End Set
    End Property

    ''' <summary>
    ''' Holds only the timer from the latest mouse enter; each enter replaces it with a new
    ''' instance.
    ''' </summary>
    Private _timer As DispatcherTimer

    Protected Overrides Sub OnAttached()
        AddHandler AssociatedObject.MouseEnter, AddressOf OnMouseEnter
        AddHandler AssociatedObject.MouseLeave, AddressOf OnMouseLeave
    End Sub

    Protected Overrides Sub OnDetaching()
        RemoveHandler AssociatedObject.MouseEnter, AddressOf OnMouseEnter
        RemoveHandler AssociatedObject.MouseLeave, AddressOf OnMouseLeave
    End Sub

    Private Sub OnMouseEnter(ByVal sender As Object, ByVal e As MouseEventArgs)
        ' Delay is read here at enter time, so changing it during a hover takes effect on the next
        ' one.
        _timer = New DispatcherTimer With {
            .Interval = TimeSpan.FromMilliseconds(Delay)
        }
        AddHandler _timer.Tick, AddressOf InvokeCommand
        _timer.Start()
    End Sub

    Private Sub InvokeCommand(ByVal sender As Object, ByVal e As EventArgs)
        ' Passes no parameter and does not consult CanExecute.
        Command.Execute(Nothing)
        StopTimer()
    End Sub

    Private Sub OnMouseLeave(ByVal sender As Object, ByVal e As MouseEventArgs)
        StopTimer()
    End Sub

    Private Sub StopTimer()
        ' Guards a leave or stop that comes before any enter has created a timer.
        If _timer Is Nothing Then Return
        _timer.[Stop]()
        RemoveHandler _timer.Tick, AddressOf InvokeCommand
    End Sub
End Class
