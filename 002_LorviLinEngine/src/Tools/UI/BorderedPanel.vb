' Panel that paints its own BackColor background and a one-pixel border with the BorderColor pen,
' double-buffered.
Namespace Tools.UI

    Public Class BorderedPanel
        Inherits Panel

        Public Property BorderColor As Pen = Pens.Black

        Public Sub New()
            MyBase.New()
            Me.SetStyle(ControlStyles.AllPaintingInWmPaint Or ControlStyles.ResizeRedraw Or ControlStyles.DoubleBuffer Or ControlStyles.UserPaint, True)
        End Sub

        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            Using brush As Brush = New SolidBrush(Me.BackColor)
                e.Graphics.FillRectangle(brush, Me.ClientRectangle)
            End Using
            ' Subtracting one keeps the outline inside the client area: a 100×50 panel gets edges
            ' at x 0 and 99, y 0 and 49.
            e.Graphics.DrawRectangle(BorderColor, 0, 0, Me.ClientSize.Width - 1, Me.ClientSize.Height - 1)
        End Sub
    End Class
End Namespace
