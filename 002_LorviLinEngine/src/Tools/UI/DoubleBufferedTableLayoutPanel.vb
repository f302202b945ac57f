' TableLayoutPanel with double buffering turned on to reduce flicker.
Namespace Tools.UI

    Public Class DoubleBufferedTableLayoutPanel
        Inherits TableLayoutPanel

        Public Sub New()
            DoubleBuffered = True
        End Sub
    End Class
End Namespace
