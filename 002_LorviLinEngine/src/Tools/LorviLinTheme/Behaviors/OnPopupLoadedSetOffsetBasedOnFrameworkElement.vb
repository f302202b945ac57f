' Positions the attached Popup once, when it first loads, by shifting it up and left by the size
' of a chosen element. The element is measured and arranged on the spot so that its actual size is
' known before the offsets are computed.
Imports System.Windows
Imports System.Windows.Controls.Primitives
Imports System.Windows.Interactivity

Namespace Tools.LorviLinTheme.Behaviors
    Public Class OnPopupLoadedSetOffsetBasedOnFrameworkElement
        Inherits Behavior(Of Popup)

        Public Shared ReadOnly FrameworkElementUsedForOffsetProperty As DependencyProperty = DependencyProperty.Register("FrameworkElementUsedForOffset", GetType(FrameworkElement), GetType(OnPopupLoadedSetOffsetBasedOnFrameworkElement), New PropertyMetadata(Nothing))

        Public Property FrameworkElementUsedForOffset() As FrameworkElement
            Get
                Return DirectCast(GetValue(FrameworkElementUsedForOffsetProperty), FrameworkElement)
            End Get
            Set(ByVal value As FrameworkElement)
                SetValue(FrameworkElementUsedForOffsetProperty, value)
            End Set
        End Property

        Protected Overrides Sub OnAttached()
            AddHandler AssociatedObject.Loaded, AddressOf OnLoaded
        End Sub

        Private Sub OnLoaded(ByVal sender As Object, ByVal e As EventArgs)
            ' Force measuring and arranging since this occured before the popup elemences were rendered
            FrameworkElementUsedForOffset.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            ' Arranging at DesiredSize gives ActualWidth and ActualHeight their measured values;
            ' without it both stay 0 and the offsets would be zero.
            FrameworkElementUsedForOffset.Arrange(New Rect(FrameworkElementUsedForOffset.DesiredSize))

            ' Display it vertically above the button
            AssociatedObject.VerticalOffset = -FrameworkElementUsedForOffset.ActualHeight
            ' An element 80 wide and 30 high gives a HorizontalOffset of -80 and a VerticalOffset
            ' of -30.
            AssociatedObject.HorizontalOffset = -FrameworkElementUsedForOffset.ActualWidth

            ' Unsubscribing makes this a one-time adjustment, so later reloads keep the first
            ' offsets.
            RemoveHandler AssociatedObject.Loaded, AddressOf OnLoaded
        End Sub
    End Class
End Namespace
