' Shows a popup window beside a WinForms pane, with its right edge on the pane's left screen edge
' and its top following the pane's top plus a per-view-model offset, kept within the screen's
' working area. The constructor installs a global mouse hook, and the Closed handler removes it.
' For a FixedPopupViewModel, a qualifying click outside both this window and the pane's visible
' bottom area sets ShouldBeClosed on the view model. Show must supply the pane first, because
' positioning and the click checks read the stored _pane. UpdateContent swaps the view model and
' re-applies the styling and position.
Imports System.ComponentModel
Imports System.Drawing
Imports System.Windows
Imports System.Windows.Input
Imports System.Windows.Interop
Imports System.Windows.Media
Imports System.Windows.Forms.Integration
Imports System.Windows.Forms
Imports LorviLin.Engine.LibraryV2.UI.Outils
Imports LorviLin.Engine.Tools.MouseAndKeyboard
Imports LorviLin.Engine.Tools.Extensions
Imports LorviLin.Engine.PowerPoint.TOCV3.UI.AdminLevelEdition
Imports LorviLin.Engine.Tools.LorviLinTheme.Windows.Popup
Imports LorviLin.Common
Imports LorviLin.Common.Wpf
Imports Point = System.Drawing.Point
Imports LorviLin.Common.Extensions

Namespace LibraryV2.UI.Pane.Views
Partial Public Class AttachedPopupWindow
    Inherits Tools.LorviLinTheme.Windows.WindowBase

    ''' <summary>
    ''' Only this case lets the mouse hook request closing.
    ''' </summary>
    Public ReadOnly Property Fixed As Boolean
        Get
            Return TypeOf DataContext Is FixedPopupViewModel
        End Get
    End Property

    Private Const DefaultVerticalOffset As Integer = -30

    Private _pane As UserControl
    Private _paneLeft As Double

    Friend Sub New(attachedPopupViewModel As IAttachedPopupViewModel)
        InitializeComponent()
        DataContext = attachedPopupViewModel
        AddAutoClosingHandler()
    End Sub
    Private Sub AddAutoClosingHandler()
        ' The hook lives from construction until Closed, where the lambda unhooks it so the
        ' callback stops firing for a closed window.
        Dim mouseHook as new Tools.MouseAndKeyboard.MouseHooks.MouseHook
        mouseHook.Hook(AddressOf OnMouseHook)

        AddHandler me.Closed, Sub(o, args) mouseHook.UnHook

    End Sub

    ''' <summary>
    ''' Always returns ContinuePropagation, so clicks still reach their targets. Closing is only
    ''' requested through the view-model flag, not done here.
    ''' </summary>
    Private Function OnMouseHook(ByVal mouseEvent As MouseHooks.MouseEvent) As MouseHooks.IMouseHook.EventActions
        If Fixed AndAlso IsPopupClosingMouseEvent(mouseEvent) Then

            Dim cursorPosition As Point = System.Windows.Forms.Cursor.Position
            ' Clicks inside the popup or on the pane's bottom strip keep a fixed popup open.
            If CursorIsInThePaneBottomArea(cursorPosition) OrElse CursorIsInTheWindow(cursorPosition) Then
                Return Tools.MouseAndKeyboard.MouseHooks.IMouseHook.EventActions.ContinuePropagation
            End If

            CType(DataContext, FixedPopupViewModel).ShouldBeClosed = True
        End If
        Return Tools.MouseAndKeyboard.MouseHooks.IMouseHook.EventActions.ContinuePropagation
    End Function

    ''' <summary>
    ''' Counts left, middle and right button releases in a client area and presses in a non-client
    ''' area.
    ''' </summary>
    Private Shared Function IsPopupClosingMouseEvent(mouseEvent As MouseHooks.MouseEvent) as Boolean
        Select Case mouseEvent.Type
            Case MouseHooks.MouseInputNotifications.WM_LBUTTONUP,
                MouseHooks.MouseInputNotifications.WM_NCLBUTTONDOWN,
                MouseHooks.MouseInputNotifications.WM_MBUTTONUP,
                MouseHooks.MouseInputNotifications.WM_NCMBUTTONDOWN,
                MouseHooks.MouseInputNotifications.WM_RBUTTONUP,
                MouseHooks.MouseInputNotifications.WM_NCRBUTTONDOWN

                Return True
            Case Else
                Return False
        End Select
    End Function

    Public Overloads Sub Show(pane As UserControl)
        ' The owner is set before the Nothing check, so a Nothing pane still sets the owner but
        ' the window is never shown.
        Me.SetOwner(new IntPtr(Engine.Instance.GetMainWindowHandle))

        If pane is Nothing Then
            Exit Sub
        End If

        _pane = pane

        ' Placement runs before showing, again on Loaded, and the top is redone on every
        ' SizeChanged.
        FormatAndPosition()
        AddHandler Loaded, AddressOf OnLoaded
        AddHandler SizeChanged, Sub() AdaptTopPositioningToPaneLocation()
        MyBase.Show()
    End Sub

    Private Sub FormatAndPosition()
        SetPopupScreenPositionFromPane()
        AdaptToViewModel()
    End Sub

    Private Sub SetPopupScreenPositionFromPane()

        Dim screenPosition As System.Drawing.Point = _pane.PointToScreen(_pane.Location)
        ' Dividing by XScaling turns device pixels into WPF units. For example, X 1920 at scaling
        ' 1.5 gives 1280, and with Width 300 Left becomes 980.
        _paneLeft = screenPosition.X / Tools.WindowsAPI.WindowPosition.XScaling
        Left = _paneLeft - Width
        AdaptTopPositioningToPaneLocation()
    End Sub

    Private Sub AdaptTopPositioningToPaneLocation()
        Dim screen = _pane.PointToScreen(_pane.Location)
        ' For example, screen Y 300 at scaling 1.5 gives 200, and with the default offset of -30
        ' the top is 170.
        Dim verticalOffset As Double = screen.Y / Tools.WindowsAPI.WindowPosition.YScaling + GetVerticalOffset()
        Dim screenBounds As Rect = WpfScreen.GetScreenFrom(screen).WorkingArea
        MaxHeight = screenBounds.Height
        If WindowBottomIsCropped(verticalOffset, screenBounds) Then
            ' Pins the window so its bottom sits on the working area's bottom instead of running
            ' past it.
            Top = screenBounds.Bottom / Tools.WindowsAPI.WindowPosition.YScaling - ActualHeight
        Else
            Top = verticalOffset
        End If
    End Sub

    Private Function WindowBottomIsCropped(windowTop As Double, screenBounds As Rect) As Boolean
        ' The window bottom is scaled back to device pixels before the comparison. For example,
        ' (170 + 600) * 1.5 = 1155, which is greater than a bottom of 1040, so the window counts
        ' as cropped.
        Return (windowTop + ActualHeight) * Tools.WindowsAPI.WindowPosition.YScaling > screenBounds.Bottom
    End Function

    Private Sub AdaptToViewModel()
        Tools.LorviLinTheme.AttachedProperties.SetExtraCornerRadius(Me, GetCornerRadius)
        ' This is an exact type match, so subclasses keep their padding.
        If DataContext.GetType() is GetType(AgendaPreviewViewModel) Then
            Me.Padding = New Thickness(0)
        End If
    End Sub

    ''' <summary>
    ''' Re-positions against the pane stored by Show.
    ''' </summary>
    Public Sub UpdateContent(attachedPopupViewModel As IAttachedPopupViewModel)
        DataContext = attachedPopupViewModel
        FormatAndPosition()
    End Sub

    Private Function GetCornerRadius() As CornerRadius

        ' FixedPopupViewModel and ItemPopupViewModel get rounded corners of 8, and every other
        ' type gets square ones.
        Select Case DataContext.GetType()
            Case GetType(FixedPopupViewModel)
                Return New CornerRadius(8)
            Case GetType(ItemPopupViewModel)
                Return New CornerRadius(8)
            Case Else
                Return New CornerRadius(0)
        End Select
    End Function

    Private Sub OnLoaded(sender As Object, e As RoutedEventArgs)
        ' Repeats the placement from Show with the Width and ActualHeight the window has once it
        ' is loaded.
        Left = _paneLeft - Width
        AdaptTopPositioningToPaneLocation()
    End Sub

    Private Function GetVerticalOffset() As Integer
        ' The agenda preview is shifted down by 17. Every other type is shifted up by
        ' DefaultVerticalOffset.
        Select Case DataContext.GetType()
            Case GetType(AgendaPreviewPopupViewModel)
                Return 17
            Case GetType(ItemPopupViewModel)
                Return DefaultVerticalOffset
            Case Else
                Return DefaultVerticalOffset
        End Select
    End Function

    Private Function CursorIsInTheWindow(cursorPosition As Point) As Boolean
        ' Uses the native window rectangle, which is in screen pixels like Cursor.Position.
        Dim bounds As System.Drawing.Rectangle = Tools.WindowsAPI.NativeApiWrapper.GetWindowRectangle(Me.GetWindowHandle()).ToDrawingRect
        Return cursorPosition.IsInRectangle(bounds)
    End Function

    Private Function CursorIsInThePaneBottomArea(cursorPosition As Point) As Boolean
        Return cursorPosition.IsInRectangle(GetPaneBottomRectangle)
    End Function

    Private Function GetPaneBottomRectangle() As System.Drawing.Rectangle
        ' Requires the pane's first control to be an ElementHost; otherwise the cast throws.
        Dim child As UIElement = (CType(_pane.Controls(0), ElementHost).Child)
        ' Only the first PaneBottom that is visible along with its ancestors is used. If there is
        ' none, Empty is returned.
        Dim bottomPane As PaneBottom = child.FindVisualChildren(Of PaneBottom).FirstOrDefault(Function(pb) pb.IsElementAndUpperHierarchyVisible)
        If bottomPane Is Nothing Then
            Return System.Drawing.Rectangle.Empty
        End If

        Dim topLeft As System.Drawing.Point = bottomPane.PointToScreen(New Windows.Point(0D, 0D)).ToDrawingPoint
        Return New System.Drawing.Rectangle(topLeft.X, topLeft.Y, bottomPane.ActualWidth, bottomPane.ActualHeight)
    End Function
End Class
End Namespace
