' Attaches to a WPF MediaElement so it sits paused once loaded and, whenever its media ends,
' rewinds and plays again, looping with no end; handlers added in OnAttached are removed again in
' OnDetaching.
Imports System.Windows
Imports System.Windows.Interactivity
Imports System.Windows.Controls

Public Class MediaElementBehavior
    Inherits Behavior(Of MediaElement)

    Protected Overrides Sub OnAttached()
        AddHandler AssociatedObject.Loaded, AddressOf OnLoaded
        AddHandler AssociatedObject.MediaEnded, AddressOf OnMediaEnded
    End Sub

    Protected Overrides Sub OnDetaching()
        RemoveHandler AssociatedObject.Loaded, AddressOf OnLoaded
        RemoveHandler AssociatedObject.MediaEnded, AddressOf OnMediaEnded
    End Sub

    ''' <summary>
    ''' Calling Play and then Pause at once leaves the media paused rather than running as soon as
    ''' the element loads.
    ''' </summary>
    Private Sub OnLoaded(ByVal sender As Object, ByVal e As RoutedEventArgs)
        AssociatedObject.Play()
        AssociatedObject.Pause()
    End Sub

    Private Sub OnMediaEnded(ByVal sender As Object, ByVal e As RoutedEventArgs)
        AssociatedObject.Position = New TimeSpan(0, 0, 0)
        AssociatedObject.Play()
    End Sub
End Class
