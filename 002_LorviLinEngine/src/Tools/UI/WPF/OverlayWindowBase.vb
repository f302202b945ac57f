Imports System.Windows
Imports System.Windows.Media

Namespace Tools.UI.WPF
    ''' <summary>
    ''' Base of the windows drawn over an Office document window: borderless, transparent,
    ''' topmost, out of the taskbar and shown without taking the focus.
    ''' </summary>
    Public Class OverlayWindowBase
        Inherits Window

        Public Sub New()
            WindowStyle = WindowStyle.None
            AllowsTransparency = True
            Background = Brushes.Transparent
            ResizeMode = ResizeMode.NoResize
            ShowInTaskbar = False
            ShowActivated = False
            Topmost = True
            AddHandler MouseMove, AddressOf HighlightForm_MouseMove
            ' The theme's brushes, which the overlays' shapes name by key.
            Resources.MergedDictionaries.Add(New LorviLin.Common.Wpf.SharedResourceDictionary With {
                .Source = New Uri("/Jalbera.LorviLin.Engine;component/Tools/LorviLinTheme/Colors.xaml", UriKind.Relative)
            })
        End Sub

        ''' <summary>
        ''' A preview only shows: once the mouse comes over it, it closes so that the document
        ''' under it gets the mouse again.
        ''' </summary>
        Protected Overridable Sub HighlightForm_MouseMove(sender As Object, e As EventArgs)
            Close()
        End Sub

        ''' <summary>
        ''' The part of the document pane the overlay covers: the pane cut down to the drawn area,
        ''' or the whole pane when the two do not meet.
        ''' </summary>
        Protected Shared Function GetWindowRectangle(presentation As Microsoft.Office.Interop.PowerPoint.Presentation, paneRectangle As RectangleF, drawnRectangle As RectangleF) As RectangleF
            Dim covered = RectangleF.Intersect(paneRectangle, drawnRectangle)
            Return If(covered.IsEmpty, paneRectangle, covered)
        End Function
    End Class
End Namespace
