' Hides or shows a Target element depending on how wide one column of the attached Grid currently
' is. Every SizeChanged of the grid re-reads the ActualWidth of the column at ColumnIndex and
' compares it with VisibilityWidthThreshold, so the target follows the layout as the grid is
' resized.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Interactivity

Namespace Tools.LorviLinTheme.Behaviors
    Public Class CollapseTargetWhenWidthUnderThreshold
        Inherits Behavior(Of Grid)

        ''' <summary>
        ''' With no Target set, size changes are ignored entirely.
        ''' </summary>
        Public Shared ReadOnly TargetProperty As DependencyProperty = DependencyProperty.Register("Target", GetType(UIElement), GetType(CollapseTargetWhenWidthUnderThreshold), New PropertyMetadata(Nothing))
        ''' <summary>
        ''' The default of 0.0 means the target is collapsed only while the column has zero width.
        ''' </summary>
        Public Shared ReadOnly VisibilityWidthThresholdProperty As DependencyProperty = DependencyProperty.Register("VisibilityWidthThreshold", GetType(Double), GetType(CollapseTargetWhenWidthUnderThreshold), New PropertyMetadata(0.0))
        ''' <summary>
        ''' Zero-based index into the grid's ColumnDefinitions; defaults to the first column.
        ''' </summary>
        Public Shared ReadOnly ColumnIndexProperty As DependencyProperty = DependencyProperty.Register("ColumnIndex", GetType(Integer), GetType(CollapseTargetWhenWidthUnderThreshold), New PropertyMetadata(0))

        Public Property Target() As UIElement
            Get
                Return DirectCast(GetValue(TargetProperty), UIElement)
            End Get
            Set(ByVal value As UIElement)
                SetValue(TargetProperty, value)
            End Set
        End Property

        Public Property VisibilityWidthThreshold() As Double
            Get
                Return DirectCast(GetValue(VisibilityWidthThresholdProperty), Double)
            End Get
            Set(ByVal value As Double)
                SetValue(VisibilityWidthThresholdProperty, value)
            End Set
        End Property

        Public Property ColumnIndex() As Integer
            Get
                Return DirectCast(GetValue(ColumnIndexProperty), Integer)
            End Get
            Set(ByVal value As Integer)
                SetValue(ColumnIndexProperty, value)
            End Set
        End Property

        Protected Overrides Sub OnAttached()
            AddHandler AssociatedObject.SizeChanged, AddressOf ToggleTargetVisibility
        End Sub

        Protected Overrides Sub OnDetaching()
            RemoveHandler AssociatedObject.SizeChanged, AddressOf ToggleTargetVisibility
        End Sub

        Private Sub ToggleTargetVisibility(sender As Object, e As SizeChangedEventArgs)
            If Target Is Nothing Then
                Exit Sub
            End If
            ' The test is strictly greater than. With a threshold of 150, a width of 151 shows the
            ' target, while 150 or 120 collapses it. Collapsing frees the target's layout space
            ' rather than just hiding it.
            Target.Visibility = If(AssociatedObject.ColumnDefinitions(ColumnIndex).ActualWidth > VisibilityWidthThreshold, Visibility.Visible, Visibility.Collapsed)
        End Sub
    End Class
End Namespace
