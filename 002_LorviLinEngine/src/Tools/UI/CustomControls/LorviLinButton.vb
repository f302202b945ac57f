' Draws a flat button whose background, text and border colours come from one of four visual
' states. Mouse, focus, click and enabled-state events each assign currentstyle, and that setter
' copies the state's three colours into fields. Each handler then calls Refresh so that OnPaint
' redraws with the new colours. The setter never repaints on its own, so a state change only shows
' up once Refresh or another paint follows it.
Imports System.Drawing.Drawing2D
Imports System.Reflection

Namespace Tools.UI.CustomControls
<System.Reflection.Obfuscation(Exclude:=True,ApplyToMembers:=False)>
Partial Public Class LorviLinButton
    Inherits Button

    Private backgroundColor As Color
    Private borderColor As Color
    Private textColor As Color
    ''' <summary>
    ''' Recorded at construction and replaced on each mouseMoved call; only the mouse-leave handler
    ''' reads it.
    ''' </summary>
    Private previousMouseLoc As New Point(Cursor.Position)
    Private _currentstyle As buttonStyle

    Public Sub New()
        initializeStyle()
    End Sub

    Private Sub initializeStyle()
        ' Sets the starting state so the colour fields hold values before the first paint; a
        ' control created disabled starts with the Disabled colours.
        Font = New Font("Segoe UI", 9, FontStyle.Regular)
        If (Enabled) Then
            currentstyle = buttonStyle.Inactive
        Else
            currentstyle = buttonStyle.Disabled
        End If
    End Sub

    Private Enum buttonStyle
        Inactive
        Active
        Clicked
        Disabled
    End Enum

    Private Property currentstyle As buttonStyle
        Get
            Return _currentstyle
        End Get
        Set(value As buttonStyle)

            ' Each branch sets all three colours, so no colour from an earlier state survives.
            ' Every hex string has its '#' stripped and is parsed as an ARGB integer whose leading
            ' byte is the alpha.
            _currentstyle = value
            Select Case value
                Case buttonStyle.Active
                    backgroundColor = Color.FromArgb(Integer.Parse("#FFD5E1F2".Replace("#", ""), Globalization.NumberStyles.HexNumber))
                    textColor = Color.FromArgb(Integer.Parse("#FF262626".Replace("#", ""), Globalization.NumberStyles.HexNumber))
                    borderColor = Color.FromArgb(Integer.Parse("#FFA3BDE3".Replace("#", ""), Globalization.NumberStyles.HexNumber))
                Case buttonStyle.Inactive
                    backgroundColor = Color.White
                    textColor = Color.FromArgb(Integer.Parse("#FF444444".Replace("#", ""), Globalization.NumberStyles.HexNumber))
                    borderColor = Color.FromArgb(Integer.Parse("#FFABABAB".Replace("#", ""), Globalization.NumberStyles.HexNumber))
                Case buttonStyle.Clicked
                    backgroundColor = Color.FromArgb(Integer.Parse("#FFA3BDE3".Replace("#", ""), Globalization.NumberStyles.HexNumber))
                    textColor = Color.FromArgb(Integer.Parse("#FF262626".Replace("#", ""), Globalization.NumberStyles.HexNumber))
                    borderColor = Color.FromArgb(Integer.Parse("#FF3E6DB5".Replace("#", ""), Globalization.NumberStyles.HexNumber))
                Case buttonStyle.Disabled
                    backgroundColor = Color.FromArgb(Integer.Parse("#FFF4F4F4".Replace("#", ""), Globalization.NumberStyles.HexNumber))
                    textColor = Color.FromArgb(Integer.Parse("#FF444444".Replace("#", ""), Globalization.NumberStyles.HexNumber))
                    borderColor = Color.FromArgb(Integer.Parse("#FFABABAB".Replace("#", ""), Globalization.NumberStyles.HexNumber))
            End Select
        End Set
    End Property

    ''' <summary>
    ''' Returns True when the cursor's screen position differs from the one stored at the previous
    ''' call, and stores the current position either way. A leave event fired with the cursor
    ''' unmoved since the last check therefore returns False.
    ''' </summary>
    Private Function mouseMoved() As Boolean
        If previousMouseLoc.Equals(Cursor.Position) Then
            previousMouseLoc = Cursor.Position
            Return False
        Else
            previousMouseLoc = Cursor.Position
            Return True
        End If
    End Function

    Private Sub LorviLinButton_MouseEnter(sender As Object, e As EventArgs) Handles MyBase.MouseEnter
        currentstyle = buttonStyle.Active
        Me.Refresh()
    End Sub

    Private Sub LorviLinButton_MouseLeave(sender As Object, e As EventArgs) Handles MyBase.MouseLeave
        ' When the cursor has not moved, the Active or Clicked colours stay in place after the
        ' mouse leaves.
        If mouseMoved() Then
            currentstyle = buttonStyle.Inactive
            Me.Refresh()
        End If
    End Sub

    Private Sub LorviLinButton_Enter(sender As Object, e As EventArgs) Handles MyBase.Enter
        currentstyle = buttonStyle.Active
        Me.Refresh()
    End Sub

    Private Sub LorviLinButton_Leave(sender As Object, e As EventArgs) Handles MyBase.Leave
        currentstyle = buttonStyle.Inactive
        Me.Refresh()
    End Sub

    ''' <summary>
    ''' Runs on MouseDown despite its name; the Clicked colours hold until another handler sets a
    ''' new state.
    ''' </summary>
    Private Sub LorviLinButton_LostFocus(sender As Object, e As EventArgs) Handles MyBase.MouseDown
        currentstyle = buttonStyle.Clicked
        Me.Refresh()
    End Sub

    ''' <summary>
    ''' Mirrors initializeStyle, so toggling Enabled always lands in Inactive or Disabled and drops
    ''' any hover or click colours.
    ''' </summary>
    Private Sub EnableEvent() Handles Me.EnabledChanged
        If (Enabled) Then
            currentstyle = buttonStyle.Inactive
        Else
            currentstyle = buttonStyle.Disabled
        End If
        Me.Refresh()
    End Sub

    Protected Overrides Sub OnPaint(e As PaintEventArgs)
        Dim graphicPath As New GraphicsPath
        Dim r = ClientRectangle

        e.Graphics.FillRectangle(New SolidBrush(backgroundColor), r)

        ' Width and height minus one keep the one-pixel border inside the client area; a 75x23
        ' button gets its outline from (0,0) to (74,22).
        e.Graphics.DrawRectangle(New Pen(borderColor), 0, 0, r.Width - 1, r.Height - 1)
        Dim stringFormat = New StringFormat
        stringFormat.Alignment = StringAlignment.Center
        stringFormat.LineAlignment = StringAlignment.Center
        e.Graphics.DrawString(Text, Font, New SolidBrush(textColor), r, stringFormat)

        ' Clips the control to its plain client rectangle, rebuilt on every paint.
        graphicPath.AddRectangle(r)
        Region = New Region(graphicPath)
    End Sub

End Class
End Namespace
