Imports System.Windows
Imports System.Windows.Interactivity
Imports System.Windows.Interop

Namespace Tools.LorviLinTheme.Behaviors
''' <summary>
''' Gives a window shown without an owner the Office main window as owner, so a modal window stays
''' above the application it blocks instead of hiding behind it.
''' </summary>
Public Class SaferShowModalBehavior
  Inherits Behavior(Of Window)

  Protected Overrides Sub OnAttached()
    MyBase.OnAttached()
    AddHandler AssociatedObject.SourceInitialized, AddressOf SetOwnerIfNone
  End Sub

  Protected Overrides Sub OnDetaching()
    RemoveHandler AssociatedObject.SourceInitialized, AddressOf SetOwnerIfNone
    MyBase.OnDetaching()
  End Sub

  Private Sub SetOwnerIfNone(sender As Object, e As EventArgs)
    Dim window = DirectCast(sender, Window)
    Dim helper As New WindowInteropHelper(window)
    If window.Owner IsNot Nothing OrElse helper.Owner <> IntPtr.Zero Then Return
    helper.Owner = Process.GetCurrentProcess().MainWindowHandle
  End Sub
End Class
End Namespace
