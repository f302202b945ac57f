' Scrolls a parent ScrollViewer so that an expander that has just opened lands at the top of the
' view. Collapse events record the last collapsed expander in a field shared by every instance.
' The next expansion uses it to correct for the height that expander's content gave up, then
' clears it. ParentScrollViewer must be set before any expansion.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Interactivity
Imports System.Windows.Media

Namespace Tools.LorviLinTheme.Behaviors
Public Class MoveOnAgendaExpanderClick
  Inherits Behavior(Of Expander)

  Public Shared ReadOnly ParentScrollViewerProperty As DependencyProperty =
      DependencyProperty.Register("ParentScrollViewer", GetType(ScrollViewer), GetType(MoveOnAgendaExpanderClick),
                                  New PropertyMetadata(Nothing))

  Public Property ParentScrollViewer As ScrollViewer
    Set(value As ScrollViewer)
      SetValue(ParentScrollViewerProperty, value)
    End Set
    Get
      Return CType(GetValue(ParentScrollViewerProperty), ScrollViewer)
    End Get
  End Property

  Private Shared _expanderToBeCollapsed As Expander

  Protected Overrides Sub OnAttached()
    AddHandler AssociatedObject.Expanded, AddressOf OnExpanderExpanded
    AddHandler AssociatedObject.Collapsed, AddressOf OnExpanderCollapsed
  End Sub

  Protected Overrides Sub OnDetaching()
    RemoveHandler AssociatedObject.Expanded, AddressOf OnExpanderExpanded
    RemoveHandler AssociatedObject.Collapsed, AddressOf OnExpanderCollapsed
  End Sub

  Private Sub OnExpanderExpanded(sender As Object, e As RoutedEventArgs)
    If Object.ReferenceEquals(sender, e.OriginalSource) Then
      Dim expandedExpander As Expander = DirectCast(sender, Expander)
      If expandedExpander IsNot Nothing Then
        Dim verticalOffset As Double = ParentScrollViewer.VerticalOffset
        ' If the recorded expander sits above the expanded one, its content height is subtracted
        ' from the offset. That content must then be a FrameworkElement, and null content counts
        ' as 0.
        If _expanderToBeCollapsed IsNot Nothing AndAlso
           GetVerticalPosition(_expanderToBeCollapsed) < GetVerticalPosition(expandedExpander) Then
          Dim previouslyCollapsedExpanderSize As Double = If(_expanderToBeCollapsed.Content IsNot Nothing, DirectCast _
            (_expanderToBeCollapsed.Content, FrameworkElement).ActualHeight, 0)
          verticalOffset -= previouslyCollapsedExpanderSize
        End If

        Dim verticalPosition = GetVerticalPosition(expandedExpander, verticalOffset)
        ParentScrollViewer.ScrollToVerticalOffset(verticalPosition)
        _expanderToBeCollapsed = Nothing
      End If
    End If
  End Sub

  Private Function GetVerticalPosition(expander As Expander) As Double
    Return GetVerticalPosition(expander, ParentScrollViewer.VerticalOffset)
  End Function

  ''' <summary>
  ''' Maps the point (0, verticalOffset) from the expander into the viewer, giving the expander's
  ''' top plus the offset. For example, top 50 and offset 200 give 250, or 130 after subtracting a
  ''' collapsed content height of 120.
  ''' </summary>
  Private Function GetVerticalPosition(expander As Expander, verticalOffset As Double) As Double
    Return expander.TransformToVisual(ParentScrollViewer).Transform(New Point(0, verticalOffset)).Y
  End Function

  Private Sub OnExpanderCollapsed(sender As Object, e As RoutedEventArgs)
    _expanderToBeCollapsed = DirectCast(sender, Expander)
  End Sub
End Class
End Namespace
