' Exposes the slide-check task pane of PowerPoint's active window as the pane host's current pane,
' returning Nothing when that window has no such pane.
Imports Microsoft.Office.Tools
Imports Microsoft.Office.Interop.PowerPoint

Imports System.Windows.Forms

Namespace PowerpointToolbox.SlideCheck.Focusers
Friend Class SlideCheckPaneHostFormWrapper
    Implements Tools.UI.IPaneHost

    Public ReadOnly Property CurrentPane() As UserControl Implements Tools.UI.IPaneHost.CurrentPane
        Get
            Dim activeWindow As DocumentWindow = Engine.PowerPoint.Application.ActiveWindow
            Dim maybeSlideCheckPane As CustomTaskPane = UI.SlideCheckPaneHostForm.TryGetPane(activeWindow)
            Return maybeSlideCheckPane?.Control
        End Get
    End Property
End Class
End Namespace
