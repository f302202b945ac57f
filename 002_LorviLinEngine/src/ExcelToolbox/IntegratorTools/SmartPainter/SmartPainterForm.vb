' A tool window that captures the formatting of one source cell and applies chosen parts of it to
' other ranges. The form is a singleton: GetInstance creates it on demand, and closing it clears
' the shared reference. On load, the single selected cell is wrapped in a SmartPainterXls. The
' check boxes and the painter's AppliedProperties dictionary are then synchronized, in one
' direction or the other depending on whether the dictionary already has entries. After that, each
' CheckedChanged handler writes its box back, and the Apply button passes the current selection to
' the painter.
Imports LorviLin.Common
Imports Microsoft.Office.Interop.Excel
Imports LorviLin.Common.Language

Namespace ExcelToolbox.IntegratorTools.SmartPainter

    Public Class SmartPainterForm

        'singleton
        Private Shared _instance As SmartPainterForm

        Private _smartPainter As SmartPainterXls

        ''' <summary>
        ''' Returns the open form if there is one. After a close, _instance is Nothing, so the next
        ''' call builds a fresh form rather than reusing a disposed one.
        ''' </summary>
        Public Shared Function GetInstance() As SmartPainterForm
            If _instance Is Nothing Then
                _instance = New SmartPainterForm
            End If

            Return _instance
        End Function

        ''' <summary>
        ''' The constructor is private so that instances come only from GetInstance. The designer
        ''' resources are loaded under the LorviLin UI culture, and the thread's previous culture is
        ''' restored afterwards so the rest of the thread keeps its own.
        ''' </summary>
        Private Sub New()
            ' This call is required by the designer.
            Dim cultureBackup As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentUICulture
            Threading.Thread.CurrentThread.CurrentUICulture = LangManager.LorviLinUICulture

            InitializeComponent()

            Threading.Thread.CurrentThread.CurrentUICulture = cultureBackup
            ' Add any initialization after the InitializeComponent() call.
        End Sub

        ''' <summary>
        ''' Clearing the shared reference here is what lets GetInstance create a new window after
        ''' this one is closed.
        ''' </summary>
        Private Sub CloseInstance() Handles Me.FormClosed
            _instance = Nothing
            MyBase.Dispose()
        End Sub

        Private Sub SmartPainterForm_Load(sender As Object, e As EventArgs) Handles MyBase.Load
            Dim selection = Engine.Excel.Application.Selection
            Dim self As Range = TryCast(selection, Range)

            ' A selection that is not a Range, or any count other than exactly one cell (for
            ' example, a 2x3 block with CountLarge 6), closes the form, leaving _smartPainter
            ' unset.
            If self Is Nothing OrElse self.CountLarge <> 1 Then
                UserDialog.ShowMsgBox("Please Select a single cell", MsgBoxStyle.Critical Or MsgBoxStyle.Question Or MsgBoxStyle.MsgBoxSetForeground, "Error")
                Me.Close()
            Else
                _smartPainter = New SmartPainterXls(self)
                ' The Width key serves as the marker. If it is absent, the dictionary is treated
                ' as new and filled from the designer defaults of the boxes. If it is present, the
                ' stored choices set the boxes, and each assignment that changes a box raises its
                ' CheckedChanged handler, which writes the same value back.
                If Not _smartPainter.AppliedProperties.ContainsKey(PaintedProperty.Width) Then
                    _smartPainter.AppliedProperties(PaintedProperty.Width) = CheckBoxWidth.Checked
                    _smartPainter.AppliedProperties(PaintedProperty.Height) = CheckBoxHeight.Checked
                    _smartPainter.AppliedProperties(PaintedProperty.Font) = CheckBoxFont.Checked
                    _smartPainter.AppliedProperties(PaintedProperty.FontSize) = CheckBoxFontSize.Checked
                    _smartPainter.AppliedProperties(PaintedProperty.FontColor) = CheckBoxFontColor.Checked
                    _smartPainter.AppliedProperties(PaintedProperty.Borders) = CheckBoxBorder.Checked
                    _smartPainter.AppliedProperties(PaintedProperty.BackgroundColor) = CheckBoxBackgroundColor.Checked
                    _smartPainter.AppliedProperties(PaintedProperty.Indent) = CheckBoxIndent.Checked
                    _smartPainter.AppliedProperties(PaintedProperty.NumberFormat) = CheckBoxNumberFormat.Checked
                Else
                    CheckBoxWidth.Checked = _smartPainter.AppliedProperties(PaintedProperty.Width)
                    CheckBoxHeight.Checked = _smartPainter.AppliedProperties(PaintedProperty.Height)
                    CheckBoxFont.Checked = _smartPainter.AppliedProperties(PaintedProperty.Font)
                    CheckBoxFontSize.Checked = _smartPainter.AppliedProperties(PaintedProperty.FontSize)
                    CheckBoxFontColor.Checked = _smartPainter.AppliedProperties(PaintedProperty.FontColor)
                    CheckBoxBorder.Checked = _smartPainter.AppliedProperties(PaintedProperty.Borders)
                    CheckBoxBackgroundColor.Checked = _smartPainter.AppliedProperties(PaintedProperty.BackgroundColor)
                    CheckBoxIndent.Checked = _smartPainter.AppliedProperties(PaintedProperty.Indent)
                    CheckBoxNumberFormat.Checked = _smartPainter.AppliedProperties(PaintedProperty.NumberFormat)
                End If
            End If
        End Sub

        ''' <summary>
        ''' Any Range is accepted here, including multi-cell and multi-area ones. The source
        ''' formatting was fixed at load time.
        ''' </summary>
        Private Sub ApplyToSelection(sender As Object, e As EventArgs) Handles ApplyButton.Click
            Dim selection = Engine.Excel.Application.Selection

            Dim selectedRange As Range = TryCast(selection, Range)
            If selectedRange Is Nothing Then
                UserDialog.ShowMsgBox("Please Select a range to apply", MsgBoxStyle.Critical Or MsgBoxStyle.Question Or MsgBoxStyle.MsgBoxSetForeground, "Error")
            Else
                _smartPainter.ApplyTo(selectedRange)
            End If
        End Sub

        ''' <summary>
        ''' Focusing the form on hover lets keyboard input, such as Escape, reach it without a click
        ''' first.
        ''' </summary>
        Private Sub SmartPainterForm_MouseEnter(sender As Object, e As EventArgs) Handles Me.MouseEnter
            Me.Focus()
        End Sub

        Private Sub SmartPainterForm_Leave(sender As Object, e As EventArgs) Handles Me.Leave

        End Sub

        ''' <summary>
        ''' Each of these handlers mirrors one box into the dictionary as soon as it changes, so
        ''' ApplyTo always sees the current choices.
        ''' </summary>
        Private Sub CheckBoxWidthChecked(sender As Object, e As EventArgs) Handles CheckBoxWidth.CheckedChanged
            _smartPainter.AppliedProperties(PaintedProperty.Width) = CheckBoxWidth.Checked
        End Sub

        Private Sub CheckBoxHeightChecked(sender As Object, e As EventArgs) Handles CheckBoxHeight.CheckedChanged
            _smartPainter.AppliedProperties(PaintedProperty.Height) = CheckBoxHeight.Checked
        End Sub

        Private Sub CheckBoxFontChecked(sender As Object, e As EventArgs) Handles CheckBoxFont.CheckedChanged
            _smartPainter.AppliedProperties(PaintedProperty.Font) = CheckBoxFont.Checked
        End Sub

        Private Sub CheckBoxFontSizeChecked(sender As Object, e As EventArgs) Handles CheckBoxFontSize.CheckedChanged
            _smartPainter.AppliedProperties(PaintedProperty.FontSize) = CheckBoxFontSize.Checked
        End Sub

        Private Sub CheckBoxFontColorChecked(sender As Object, e As EventArgs) Handles CheckBoxFontColor.CheckedChanged
            _smartPainter.AppliedProperties(PaintedProperty.FontColor) = CheckBoxFontColor.Checked
        End Sub

        Private Sub CheckBoxBorders(sender As Object, e As EventArgs) Handles CheckBoxBorder.CheckedChanged
            _smartPainter.AppliedProperties(PaintedProperty.Borders) = CheckBoxBorder.Checked
        End Sub

        Private Sub CheckBoxBackgroundChecked(sender As Object, e As EventArgs) Handles CheckBoxBackgroundColor.CheckedChanged
            _smartPainter.AppliedProperties(PaintedProperty.BackgroundColor) = CheckBoxBackgroundColor.Checked
        End Sub

        Private Sub CheckBoxIndentChecked(sender As Object, e As EventArgs) Handles CheckBoxIndent.CheckedChanged
            _smartPainter.AppliedProperties(PaintedProperty.Indent) = CheckBoxIndent.Checked
        End Sub

        Private Sub CheckBoxNumberFormatChecked(sender As Object, e As EventArgs) Handles CheckBoxNumberFormat.CheckedChanged
            _smartPainter.AppliedProperties(PaintedProperty.NumberFormat) = CheckBoxNumberFormat.Checked
        End Sub
        ''' <summary>
        ''' Escape closes the window, and through FormClosed this also clears the singleton
        ''' reference.
        ''' </summary>
        Private Sub Form_KeyPress(sender As Object, e As KeyPressEventArgs) Handles MyBase.KeyPress
            If e.KeyChar = ChrW(Keys.Escape) Then
                Me.Close()
            End If
        End Sub
    End Class
End Namespace
