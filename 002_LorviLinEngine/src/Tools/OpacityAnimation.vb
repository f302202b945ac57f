Imports System.Windows
Imports System.Windows.Media.Animation

Namespace Tools
    ''' <summary>
    ''' FadeEnabled makes an element fade in (opacity 0 to 1) each time it is loaded.
    ''' </summary>
    Public NotInheritable Class OpacityAnimation
        Private Shared ReadOnly FadeDuration As New Duration(TimeSpan.FromMilliseconds(200))

        Public Shared ReadOnly FadeEnabledProperty As DependencyProperty =
            DependencyProperty.RegisterAttached("FadeEnabled", GetType(Boolean), GetType(OpacityAnimation),
                                                New PropertyMetadata(False, AddressOf OnFadeEnabledChanged))

        Private Sub New()
        End Sub

        Public Shared Function GetFadeEnabled(element As DependencyObject) As Boolean
            Return CBool(element.GetValue(FadeEnabledProperty))
        End Function

        Public Shared Sub SetFadeEnabled(element As DependencyObject, value As Boolean)
            element.SetValue(FadeEnabledProperty, value)
        End Sub

        Private Shared Sub OnFadeEnabledChanged(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
            Dim element = TryCast(d, FrameworkElement)
            If element Is Nothing Then Return
            RemoveHandler element.Loaded, AddressOf FadeIn
            If CBool(e.NewValue) Then AddHandler element.Loaded, AddressOf FadeIn
        End Sub

        Private Shared Sub FadeIn(sender As Object, e As RoutedEventArgs)
            DirectCast(sender, UIElement).BeginAnimation(UIElement.OpacityProperty, New DoubleAnimation(0, 1, FadeDuration))
        End Sub
    End Class
End Namespace
