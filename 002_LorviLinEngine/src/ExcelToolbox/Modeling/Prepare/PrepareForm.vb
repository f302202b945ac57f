' A form kept as one reusable instance. GetInstance builds it on first use or after it was
' disposed, and the constructor creates its controls under the application's UI culture. Escape
' closes it. OnPaint draws a one-pixel border and, when the form's minimum and maximum sizes
' differ, a dotted resize grip in the bottom-right corner.
Imports Microsoft.Win32
Imports LorviLin.Common
Imports LorviLin.Common.Language

Namespace ExcelToolbox.Modeling.Prepare
    <Reflection.Obfuscation(Exclude:=True, Feature:="default", ApplyToMembers:=False)>
    Public Partial Class PrepareForm
        ''' <summary>
        ''' Shared, so every GetInstance caller gets the same window while it is alive.
        ''' </summary>
        Private Shared _instance As PrepareForm

        ''' <summary>
        ''' The four grip shades are parsed from ARGB hex strings. Each grip dot is drawn once per
        ''' shade at a one-pixel offset, so every dot becomes a 2×2 block.
        ''' </summary>
        ReadOnly _dotColor1 As Color = Color.FromArgb(Integer.Parse("#FFAAAAAA".Replace("#", ""), Globalization.NumberStyles.HexNumber))
        ReadOnly _dotColor2 As Color = Color.FromArgb(Integer.Parse("#FFCFCFCF".Replace("#", ""), Globalization.NumberStyles.HexNumber))
        ReadOnly _dotColor3 As Color = Color.FromArgb(Integer.Parse("#FFE2E2E2".Replace("#", ""), Globalization.NumberStyles.HexNumber))
        ReadOnly _dotColor4 As Color = Color.FromArgb(Integer.Parse("#FFFFFFFF".Replace("#", ""), Globalization.NumberStyles.HexNumber))

        Public Shared Function GetInstance() As PrepareForm
            ' A closed form is disposed, so a fresh one is built instead of handing back an
            ' unusable object.
            If _instance Is Nothing OrElse _instance.IsDisposed Then
                _instance = New PrepareForm()
            End If

            Return _instance
        End Function

        Private Sub New()
            ' Resources read during InitializeComponent follow the thread's UI culture, so the
            ' culture is switched only around that call and then restored for the rest of the
            ' thread.
            Dim stash = System.Threading.Thread.CurrentThread.CurrentUICulture

            System.Threading.Thread.CurrentThread.CurrentUICulture = LangManager.LorviLinUICulture

            InitializeComponent()

            System.Threading.Thread.CurrentThread.CurrentUICulture = stash
        End Sub

        Private Sub Form_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Me.KeyPress
            ' Chr(27) is the Escape character.
            If e.KeyChar = Chr(27) Then Me.Close()
        End Sub

        Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)

            MyBase.OnPaint(e)

            Dim rect As Rectangle = Me.ClientRectangle

            ' A one-pixel pen draws the right and bottom edges at x+width and y+height, so
            ' shrinking keeps them inside the client area; a client width of 300 puts the right
            ' edge at column 299.
            rect.Width -= 1
            rect.Height -= 1

            Dim borderColor = Color.FromArgb(Integer.Parse("#FF646464".Replace("#", ""), Globalization.NumberStyles.HexNumber))

            Using brush As SolidBrush = New SolidBrush(borderColor)
                e.Graphics.DrawRectangle(New Pen(brush), rect)
            End Using

            ' Draw resizing points
            If MinimumSize <> MaximumSize Then

                ' The grip is laid out from one pixel inside the border. For a client width of
                ' 300, rect.Width is now 298, the cleared patch spans columns 289–297, and dots
                ' fall at columns 295, 292 and 289.
                rect.Width -= 1
                rect.Height -= 1

                ' Clears a 9×9 square in the back colour so the grip sits on a plain patch.
                e.Graphics.FillRectangle(New SolidBrush(Me.BackColor), rect.Width - 9, rect.Height - 9, 9, 9)
                ' Six positions, back 3, 6 or 9 pixels from the corner, form a stair-step
                ' triangle: three dots on the bottom row, two on the middle row and one on top.
                e.Graphics.FillRectangle(New SolidBrush(_dotColor1), rect.Width - 3, rect.Height - 3, 1, 1)
                e.Graphics.FillRectangle(New SolidBrush(_dotColor1), rect.Width - 6, rect.Height - 3, 1, 1)
                e.Graphics.FillRectangle(New SolidBrush(_dotColor1), rect.Width - 3, rect.Height - 6, 1, 1)
                e.Graphics.FillRectangle(New SolidBrush(_dotColor1), rect.Width - 9, rect.Height - 3, 1, 1)
                e.Graphics.FillRectangle(New SolidBrush(_dotColor1), rect.Width - 6, rect.Height - 6, 1, 1)
                e.Graphics.FillRectangle(New SolidBrush(_dotColor1), rect.Width - 3, rect.Height - 9, 1, 1)

                ' The same six positions, one pixel higher.
                e.Graphics.FillRectangle(New SolidBrush(_dotColor2), rect.Width - 3, rect.Height - 3 - 1, 1, 1)
                e.Graphics.FillRectangle(New SolidBrush(_dotColor2), rect.Width - 6, rect.Height - 3 - 1, 1, 1)
                e.Graphics.FillRectangle(New SolidBrush(_dotColor2), rect.Width - 3, rect.Height - 6 - 1, 1, 1)
                e.Graphics.FillRectangle(New SolidBrush(_dotColor2), rect.Width - 9, rect.Height - 3 - 1, 1, 1)
                e.Graphics.FillRectangle(New SolidBrush(_dotColor2), rect.Width - 6, rect.Height - 6 - 1, 1, 1)
                e.Graphics.FillRectangle(New SolidBrush(_dotColor2), rect.Width - 3, rect.Height - 9 - 1, 1, 1)

                ' The same six positions, one pixel to the left.
                e.Graphics.FillRectangle(New SolidBrush(_dotColor3), rect.Width - 3 - 1, rect.Height - 3, 1, 1)
                e.Graphics.FillRectangle(New SolidBrush(_dotColor3), rect.Width - 6 - 1, rect.Height - 3, 1, 1)
                e.Graphics.FillRectangle(New SolidBrush(_dotColor3), rect.Width - 3 - 1, rect.Height - 6, 1, 1)
                e.Graphics.FillRectangle(New SolidBrush(_dotColor3), rect.Width - 9 - 1, rect.Height - 3, 1, 1)
                e.Graphics.FillRectangle(New SolidBrush(_dotColor3), rect.Width - 6 - 1, rect.Height - 6, 1, 1)
                e.Graphics.FillRectangle(New SolidBrush(_dotColor3), rect.Width - 3 - 1, rect.Height - 9, 1, 1)

                ' One pixel up and left, so the fourth shade sits at each block's top-left.
                e.Graphics.FillRectangle(New SolidBrush(_dotColor4), rect.Width - 3 - 1, rect.Height - 3 - 1, 1, 1)
                e.Graphics.FillRectangle(New SolidBrush(_dotColor4), rect.Width - 6 - 1, rect.Height - 3 - 1, 1, 1)
                e.Graphics.FillRectangle(New SolidBrush(_dotColor4), rect.Width - 3 - 1, rect.Height - 6 - 1, 1, 1)
                e.Graphics.FillRectangle(New SolidBrush(_dotColor4), rect.Width - 9 - 1, rect.Height - 3 - 1, 1, 1)
                e.Graphics.FillRectangle(New SolidBrush(_dotColor4), rect.Width - 6 - 1, rect.Height - 6 - 1, 1, 1)
                e.Graphics.FillRectangle(New SolidBrush(_dotColor4), rect.Width - 3 - 1, rect.Height - 9 - 1, 1, 1)
            End If

        End Sub
    End Class
End Namespace
