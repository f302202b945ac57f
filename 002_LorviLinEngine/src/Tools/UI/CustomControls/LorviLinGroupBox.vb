' Draws a group box whose only decoration is a shaded header strip holding the caption, with a
' one-pixel rule under it. The constructor fixes colours, font, spacing and paint styles once
' through initializeStyle, and OnPaint reads those fields on every repaint. Because UserPaint is
' on and the base OnPaint is not called, nothing else is painted by this class.
Imports System.Drawing.Drawing2D
Imports System.ComponentModel
Imports System.Windows.Forms

Namespace Tools.UI.CustomControls
Public Class LorviLinGroupBox
    Inherits GroupBox
    ''' <summary>
    ''' Held as a plain flag; nothing in this class acts on it.
    ''' </summary>
    <Description("LorviLin: Set whether or not the GroupBox is able to be resized to it's parent width on form resize. Needs to be implemented in the parent control to work. Already implemented in LorviLinTabControl.")> _
    <Browsable(True)> _
    <DefaultValue(True)> Public Property AutoResizeToParent As Boolean = True

    Dim backgroundColor As Color
    Dim borderColor As Color
    Dim textColor As Color
    Dim textPadding As New Point
    Dim textFont As Font

    Public Sub New() 'set the default style.
        initializeStyle()
        'Use this to disable flicker.
        Me.SetStyle(ControlStyles.AllPaintingInWmPaint Or ControlStyles.UserPaint Or ControlStyles.OptimizedDoubleBuffer, True)
    End Sub

    Private Sub initializeStyle()

        Me.DoubleBuffered = True
        Me.Width = 625
        ' ResizeRedraw repaints the whole control on any resize, so the header strip follows a new
        ' width; UserPaint with AllPaintingInWmPaint sends all drawing through OnPaint with no
        ' separate background erase.
        Me.SetStyle(ControlStyles.DoubleBuffer, True)
        Me.SetStyle(ControlStyles.ResizeRedraw, True)
        Me.SetStyle(ControlStyles.AllPaintingInWmPaint, True)
        Me.SetStyle(ControlStyles.UserPaint, True)
        ' The 14-pixel top padding, against 3 elsewhere, leaves room for the header strip above
        ' docked children.
        Me.Padding = New System.Windows.Forms.Padding(3, 14, 3, 3)
        Me.Margin = New System.Windows.Forms.Padding(11, 3, 3, 3)

        ' Each colour string has its leading # removed and is parsed as a hexadecimal ARGB integer
        ' for Color.FromArgb.
        backgroundColor = Color.FromArgb(Integer.Parse("#FFEEEEEE".Replace("#", ""), Globalization.NumberStyles.HexNumber))
        borderColor = Color.FromArgb(Integer.Parse("#FFC0C0C0".Replace("#", ""), Globalization.NumberStyles.HexNumber))
        textColor = Color.FromArgb(Integer.Parse("#FF777777".Replace("#", ""), Globalization.NumberStyles.HexNumber))
        textPadding.X = 5
        textPadding.Y = 3
        textFont = New Font("Segoe UI", 9, FontStyle.Bold)

    End Sub

    Protected Overrides Sub OnPaint(e As PaintEventArgs)
        e.Graphics.SmoothingMode = SmoothingMode.AntiAlias

        Dim textSize As Size = TextRenderer.MeasureText(Me.Text, textFont)

        Dim groupBoxBounds As Rectangle = Me.ClientRectangle
        ' Header height is the caption height plus 8. For example, a caption 15 pixels high gives
        ' a 23-pixel strip, with the rule at Y = 23 and the caption box at (5, 3) with height 18.
        groupBoxBounds.Height = textSize.Height + 8
        Dim groupBoxTextBounds As Rectangle = Me.ClientRectangle
        groupBoxTextBounds.X += textPadding.X
        groupBoxTextBounds.Y += textPadding.Y
        groupBoxTextBounds.Width = groupBoxBounds.Width + textPadding.X
        groupBoxTextBounds.Height = textSize.Height + textPadding.Y

        Dim groupBorderBounds As Rectangle = groupBoxBounds
        groupBorderBounds.Height = 1
        ' Setting Y to the strip height puts the rule just below the filled strip rather than over
        ' its last row.
        groupBorderBounds.Y = groupBoxBounds.Height

        'draw background
        e.Graphics.FillRectangle(New SolidBrush(backgroundColor), groupBoxBounds)
        'draw border
        e.Graphics.FillRectangle(New SolidBrush(borderColor), groupBorderBounds)
        'draw text
        e.Graphics.DrawString(Me.Text, textFont, New SolidBrush(textColor), groupBoxTextBounds)

    End Sub

End Class
End Namespace
