' Code-behind for a WPF window that shows an in-app message anchored just below a highlighted
' element. Show skips display when the element lies beyond the main window's right edge. Otherwise
' it records the main window handle, makes that window the owner, shows itself and starts a 750 ms
' timer. Each tick dispatches UpdatePosition onto the engine's main thread, and Activated also
' calls it. The window moves only when the element's bounds have changed. Messages with video keep
' the window at zero size until the media opens. It then sizes to content, starts the
' "AnimationStoryboard" resource and plays the video.
Imports System.Threading
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media.Animation
Imports LorviLin.Common.Extensions
Imports LorviLin.Common.Logging
Imports LorviLin.Engine.Onboarding.UI.Helpers
Imports LorviLin.Engine.Onboarding.ViewModel.Interfaces
Imports LorviLin.Engine.PowerPoint.ContextualMenu.ExcelLinkContextualMenu
Imports LorviLin.Engine.Tools.Async
Imports LorviLin.Engine.Tools.Extensions

Namespace Onboarding.UI.View
    Public Class InAppMessageWindow
        Private ReadOnly _inAppMessageWindowHelper As InAppMessageWindowHelper
        Private _timer As Timer
        ''' <summary>
        ''' The bounds last applied to the window; UpdatePosition compares against them to skip
        ''' redundant moves and log entries.
        ''' </summary>
        Private _highlightedElementBoundsBefore As Rect

        Private Shared ReadOnly PositionSynchronizationInterval As TimeSpan = TimeSpan.FromMilliseconds(750)

        Private _mainThreadDispatcher As ThreadDispatcher

        ''' <summary>
        ''' Captured in Show; UpdatePosition stops moving the window once the engine reports a
        ''' different main window handle.
        ''' </summary>
        Private _mainWindowHandle As Integer

        ''' <summary>
        ''' Backing store for the direction flag, which is True when the helper placed the content
        ''' to the left of the icon column.
        ''' </summary>
        Private Shared Property DisplaysContentToTheLeftOfLorviLinIconColumnProperty As DependencyProperty =
                DependencyProperty.Register("DisplaysContentToTheLeftOfLorviLinIconColumn", GetType(Boolean), GetType(InAppMessageWindow))

        Public Property DisplaysContentToTheLeftOfLorviLinIconColumn As Boolean
            Get
                Return GetValue(DisplaysContentToTheLeftOfLorviLinIconColumnProperty)
            End Get
            Set(value As Boolean)
                SetValue(DisplaysContentToTheLeftOfLorviLinIconColumnProperty, value)
            End Set
        End Property

        Private Shared Property HighlightedElementProperty As DependencyProperty = DependencyProperty.Register(
            "HighlightedElement", GetType(IHighlightableElement), GetType(InAppMessageWindow), New PropertyMetadata(AddressOf HighlightedElementChanged))

        ''' <summary>
        ''' Runs whenever the highlighted element changes, including the assignment in the
        ''' constructor. Before Show, _mainWindowHandle is still zero, so UpdatePosition normally
        ''' returns early there.
        ''' </summary>
        Private Shared Sub HighlightedElementChanged(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
            Dim messageWindow = DirectCast(d, InAppMessageWindow)
            messageWindow.HighlightedElement = DirectCast(e.NewValue, IHighlightableElement)
            messageWindow.UpdatePosition()
        End Sub

        Private Property HighlightedElement As IHighlightableElement
            Get
                Return GetValue(HighlightedElementProperty)
            End Get
            Set(value As IHighlightableElement)
                SetValue(HighlightedElementProperty, value)
            End Set
        End Property

        Public Sub New(viewmodel As IInAppMessageViewModel, inAppMessageWindowHelper As InAppMessageWindowHelper)
            InitializeComponent()

            DataContext = viewmodel

            If TypeOf viewmodel Is IInAppMessageWithVideoViewModel Then
                ' Zero size with manual sizing keeps the window effectively invisible until
                ' OnMediaOpened restores content sizing.
                SizeToContent = SizeToContent.Manual
                Width = 0
                Height = 0

                AddHandler ContentRendered, AddressOf OnContentWithVideoRendered
            Else
                AddHandler ContentRendered, AddressOf OnRendered
            End If

            _inAppMessageWindowHelper = inAppMessageWindowHelper
            HighlightedElement = viewmodel.ElementToHighlight
        End Sub

        Private Sub OnContentWithVideoRendered(sender As Object, e As EventArgs)
            ' Detached on the first call so the lookup runs once per window.
            RemoveHandler ContentRendered, AddressOf OnContentWithVideoRendered

            ' Only the first MediaElement in the visual tree is wired. If there is none, the
            ' window keeps its zero size.
            Dim element As MediaElement = DependencyObjectExtensions.FindVisualChildren(Of MediaElement)(Me).FirstOrDefault()

            If element Is Nothing Then
                Return
            End If

            AddHandler element.MediaOpened, AddressOf OnMediaOpened
        End Sub

        Private Sub OnMediaOpened(sender As Object, e As RoutedEventArgs)
            Dim element = TryCast(sender, MediaElement)

            If element Is Nothing Then
                Return
            End If

            RemoveHandler element.MediaOpened, AddressOf OnMediaOpened
            ' Now that the media is open, sizing to content lets the window grow to fit the video.
            SizeToContent = SizeToContent.WidthAndHeight

            Dim animationStoryboard = GetStoryboard()
            ' Without the storyboard resource the video is not played either.
            If animationStoryboard Is Nothing Then
                Return
            End If
            animationStoryboard.Begin()

            element.Play()
        End Sub

        Private Function GetStoryboard() As Storyboard
            ' Yields Nothing when the resource is missing or is not a Storyboard.
            Return TryCast(Resources("AnimationStoryboard"), Storyboard)
        End Function

        Private Sub OnRendered(sender As Object, e As EventArgs)
            RemoveHandler ContentRendered, AddressOf OnRendered

            Dim animationStoryboard As Storyboard = GetStoryboard()
            If animationStoryboard Is Nothing Then
                Return
            End If
            animationStoryboard.Begin()
        End Sub

        Private Sub UpdatePosition() Handles Me.Activated
            ' Skips while Width is NaN, because the helper needs a numeric width. Also skips when
            ' the engine's main window differs from the one captured in Show.
            If Double.IsNaN(Width) OrElse (_mainWindowHandle <> Engine.Instance.GetMainWindowHandle()) Then
                Return
            End If

            Dim highlightedElementBounds = HighlightedElement.GetBounds()
            ' Rect equality compares position and size, so any change of either triggers a
            ' reposition.
            If highlightedElementBounds = _highlightedElementBoundsBefore Then
                Return
            End If

            Log.Info($"[{NameOf(UpdatePosition)}] highlighted element position changed to {highlightedElementBounds.ToString()}")
            SetPositionAndDirection(highlightedElementBounds)

            ' Places the window's top edge at the element's bottom edge.
            Top = highlightedElementBounds.Top + highlightedElementBounds.Height
            _highlightedElementBoundsBefore = highlightedElementBounds
        End Sub

        Private Sub SetPositionAndDirection(highlightedElementBounds As Rect)
            ' LorviLinIconColumnBorder.Width serves as the logo column width that the helper
            ' centres on the element.
            Dim positionAndDirection = _inAppMessageWindowHelper.GetPositionAndDisplayDirection(Width, highlightedElementBounds, LorviLinIconColumnBorder.Width)
            Left = positionAndDirection.Item1
            DisplaysContentToTheLeftOfLorviLinIconColumn = positionAndDirection.Item2 = DisplayDirection.Left
        End Sub

        Public Overloads Sub Show()
            ' An element that starts right of the main window's right edge means no window and no
            ' timer.
            If HighlightedElementIsOutOfBound() Then
                Return
            End If
            _mainWindowHandle = Engine.Instance.GetMainWindowHandle()

            Me.SetOwner(New IntPtr(_mainWindowHandle))

            MyBase.Show()

            ActivateRecurringPositionUpdate()
        End Sub

        Private Function HighlightedElementIsOutOfBound() As Boolean
            Return _inAppMessageWindowHelper.GetMainWindowRectangle().Right < HighlightedElement.GetBounds().Left
        End Function

        Private Sub ActivateRecurringPositionUpdate()
            _mainThreadDispatcher = New ThreadDispatcher(Engine.Instance.MainThreadDispatcher)
            ' A System.Threading.Timer first fires after 750 ms and then every 750 ms. Its
            ' callbacks run off the UI thread, which is why each tick is dispatched.
            _timer = New Timer(AddressOf OnTimerTickDispatchUpdatePosition, Nothing, PositionSynchronizationInterval, PositionSynchronizationInterval)
        End Sub

        Private Sub OnCloseDisposeOfTimer() Handles Me.Closing
            ' Stops the ticks so they no longer dispatch position updates for this window.
            _timer.Dispose()
        End Sub

        Private Sub OnTimerTickDispatchUpdatePosition(unused As Object)
            _mainThreadDispatcher.Dispatch(AddressOf SaferUpdatePosition)
        End Sub

        ''' <summary>
        ''' Wraps UpdatePosition for timer-driven calls so that an exception on a tick is logged as
        ''' a warning instead of propagating through the dispatcher.
        ''' </summary>
        Private Sub SaferUpdatePosition()
            Try
                UpdatePosition()
            Catch e As Exception
                Log.Warning($"{NameOf(SaferUpdatePosition)} raised an exception of type {e.GetType()}: {e.Message}")
            End Try
        End Sub

    End Class
End Namespace
