' A ComboBox that consumes mouse wheel events without calling the base handler, so scrolling does
' not change the selection.
Imports System.Windows.Forms

Namespace Tools.UI.Winforms

    Public Class NoMouseWheelComboBox
        Inherits ComboBox

        Protected Overrides Sub OnMouseWheel(e As MouseEventArgs)

            Dim h As HandledMouseEventArgs = DirectCast(e, HandledMouseEventArgs)
            h.Handled = True

        End Sub

    End Class

End Namespace
