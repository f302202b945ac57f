Imports System.Drawing.Drawing2D
Imports System.Runtime.InteropServices
Imports LorviLin.Common.Language
Imports LorviLin.Common.Logging
Imports LorviLin.Engine.ExcelToolbox.Modeling.Prepare.PrepareWaitFormUpdater
Imports LorviLin.Engine.Tools.WindowsAPI
Imports Excel = Microsoft.Office.Interop.Excel

Namespace ExcelToolbox.Modeling.Prepare
<System.Reflection.Obfuscation(Exclude:=True, Feature:="default", ApplyToMembers:=False)>
Public Class PrepareWaitForm

    Private Const WM_NCLBUTTONDOWN As Integer = &HA1
    Private Const HT_CAPTION As Integer = &H2

    <DllImportAttribute("user32.dll")>
    Private Shared Function SendMessage(ByVal hWnd As IntPtr, ByVal msg As Integer, ByVal wParam As Integer, ByVal lParam As Integer) As Integer
    End Function

    <DllImportAttribute("user32.dll")>
    Private Shared Function ReleaseCapture() As Boolean
    End Function

    ''' <summary>
    ''' These images are shared by all instances. Controls only reference them.
    ''' </summary>
    Private Shared ReadOnly ErrorImage As Image = My.Resources.error_64
    Private Shared ReadOnly SuccessImage As Image = My.Resources.check_mark_64
    Private Shared ReadOnly WarningImage As Image = My.Resources.warning_64

    Private Shared _currentInstance As PrepareWaitForm

    Private _PrepareActions As SortedDictionary(Of PrepareActionType, IPrepareAction)
    Private _lastUpdatedPrepareActionType As PrepareActionType

    Private ReadOnly _PrepareActionTypesReports As New Dictionary(Of PrepareActionType, IPrepareReport)
    Private ReadOnly _finalReport As FinalReport

    Private Const LineHeight As Integer = 18
    Private Const MyDefaultMargin As Integer = 10

    Private Sub PrepareWaitForm_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        'Using WindowsAPI to make the form movable by triggering system event
        If e.Button = System.Windows.Forms.MouseButtons.Left Then
            ' Mouse capture must be released first, or the control that got the press keeps the
            ' mouse and the window never starts moving.
            Call ReleaseCapture()
            ' Windows treats the press as a click on a title bar and runs its own drag loop, which
            ' lets this borderless form be moved.
            Call SendMessage(Me.Handle, WM_NCLBUTTONDOWN, HT_CAPTION, 0)
        End If
    End Sub

    Private Sub MakeMovable()
        'Calls PrepareWaitForm_MouseDown whenever one triggers a MouseDown event on any control in the form
        AddHandler Me.MouseDown, AddressOf PrepareWaitForm_MouseDown
        ' The OK button and the progress bar get no handler, so clicks on the button still reach
        ' it.
        AddHandler LogoLorviLin.MouseDown, AddressOf PrepareWaitForm_MouseDown
        AddHandler PrepareActionsTableLayout.MouseDown, AddressOf PrepareWaitForm_MouseDown
        AddHandler labelTitle.MouseDown, AddressOf PrepareWaitForm_MouseDown
        AddHandler WhiteRectangle.MouseDown, AddressOf PrepareWaitForm_MouseDown
    End Sub

    Private Property PrepareActions As SortedDictionary(Of PrepareActionType, IPrepareAction)
        Set(value As SortedDictionary(Of PrepareActionType, IPrepareAction))
            _PrepareActions = value
            ' Setting the actions rebuilds every row, which drops any icon or report already
            ' shown.
            ResetTableLayout()
        End Set
        Get
            Return _PrepareActions
        End Get
    End Property

    Private Sub New(ByVal PrepareActions As SortedDictionary(Of PrepareActionType, IPrepareAction), ByVal finalreport As FinalReport)
        ' Forcing localization culture for the form
        Dim currentCulture As Globalization.CultureInfo
        currentCulture = Threading.Thread.CurrentThread.CurrentUICulture
        ' The culture is switched only around InitializeComponent, so resources load in the
        ' product language. The caller's culture is restored right after.
        Threading.Thread.CurrentThread.CurrentUICulture = LangManager.LorviLinUICulture
        ' This call is required by the designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
        Threading.Thread.CurrentThread.CurrentUICulture = currentCulture

        Me.PrepareActions = PrepareActions
        _finalReport = finalreport
    End Sub

    Friend Shared Function CreateInstance(ByVal PrepareActions As Dictionary(Of PrepareActionType, IPrepareAction), finalReport As FinalReport) As PrepareWaitForm
        ' Only one instance exists at a time. Creating a new one closes and disposes the previous
        ' one.
        If _currentInstance IsNot Nothing Then Terminate()

        ' The SortedDictionary orders rows by action type, whatever the order of the given
        ' dictionary.
        _currentInstance = New PrepareWaitForm(New SortedDictionary(Of PrepareActionType, IPrepareAction)(PrepareActions), finalReport)
        Return _currentInstance
    End Function

    Friend Shared Function GetInstance() As PrepareWaitForm
        Return _currentInstance
    End Function

    ''' <summary>
    ''' Resets the PrepareActionsTableLayout (notably when new PrepareActions are added from subscriptions)
    ''' </summary>
    Private Sub ResetTableLayout()
        PrepareActionsTableLayout.Controls.Clear()
        PrepareActionsTableLayout.RowStyles.Clear()

        ' GrowStyle is FixedSize, so the table cannot gain rows beyond this count.
        PrepareActionsTableLayout.RowCount = PrepareActions.Count
        For i As Integer = 0 To PrepareActions.Count - 1 Step +1
            Dim label As New Label() With {
                .Text = GetPrepareActionTypeDescription(PrepareActions.ElementAt(i).Key),
                .AutoSize = True
            }
            PrepareActionsTableLayout.Controls.Add(label, 0, i)

        Next
    End Sub

    ''' <summary>
    ''' Gets a description for a given PrepareActionType.
    ''' </summary>
    Private Function GetPrepareActionTypeDescription(ByVal PrepareActionType As PrepareActionType) As String
        ' Throws for a type that is not a key of PrepareActions. Only those types have a row.
        Return "- " & PrepareActions(PrepareActionType).Description
    End Function

    Private Shared Sub Terminate()
        If _currentInstance IsNot Nothing AndAlso Not _currentInstance.IsDisposed() Then

            _currentInstance.Close()
            _currentInstance.Dispose()
            _currentInstance = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Updates the state of a given PrepareActionType.
    ''' </summary>
    ''' <param name="PrepareActionType">The PrepareActionType we want to update.</param>
    ''' <param name="PrepareReport">Data to set the report text of PrepareActionType</param>
    ''' <remarks>
    ''' This sub (re)initializes and connects the progress bar to the requested PrepareActionType.
    ''' Hence, if the PrepareActionType is not one of the initial PrepareActions, this sub takes care of adding it to the window.
    ''' </remarks>
    Friend Sub Initialize(ByVal PrepareActionType As PrepareActionType, ByVal PrepareReport As IPrepareReport)
        ' Add throws if the same action type is initialized twice on one form.
        _PrepareActionTypesReports.Add(PrepareActionType, PrepareReport)
        ' Zero means no action has been updated yet. Otherwise the previous action is marked
        ' finished before the next one starts.
        If _lastUpdatedPrepareActionType <> 0 Then FinishAction(_lastUpdatedPrepareActionType)
        ' current 0 of total 1 resets the bar, puts the row in bold and writes its report. The
        ' computed value is 0, so the bar is not set again.
        SetProgress(PrepareActionType, 0, 1, PrepareReport)
    End Sub

    ''' <summary>
    ''' Sets the progress for the given PrepareActionType.
    ''' </summary>
    ''' <param name="PrepareActionType">The PrepareActionType we want to update.</param>
    ''' <param name="current">The current progress.</param>
    ''' <param name="total">The maximum progress.</param>
    ''' <param name="PrepareReport">Data to set the report text of PrepareActionType</param>
    ''' <param name="forceRefresh">If set to True, the progress bar moves at its next step.</param>
    ''' <remarks>
    ''' The PrepareActionType to update must be one of the initial PrepareActions OR be initialized first.
    ''' </remarks>
    Friend Sub SetProgress(ByVal PrepareActionType As PrepareActionType, ByVal current As Long, ByVal total As Long, ByVal PrepareReport As IPrepareReport, Optional ByVal forceRefresh As Boolean = False)

        ' This checks the shared instance, not Me. Once Terminate has cleared it, updates return
        ' without touching any control.
        If _currentInstance Is Nothing Then Return

        _lastUpdatedPrepareActionType = PrepareActionType
        _PrepareActionTypesReports(PrepareActionType) = PrepareReport
        Dim hasChanged As Boolean = False

        If (forceRefresh) Then
            SetReportText(PrepareActionType, PrepareReport)
            ' With forceRefresh, current and total are ignored. The bar creeps one step per call
            ' and wraps to 0 at 499, so it keeps moving when the total is unknown.
            If PrepareProgressBar.Value < PrepareProgressBar.Maximum - 1 Then
                PrepareProgressBar.Value += 1
            Else
                PrepareProgressBar.Value = 0
            End If
        Else
            If current = 0 Then
                PrepareProgressBar.Value = 0
                HighlightAction(PrepareActionType)
                SetReportText(PrepareActionType, PrepareReport)
                hasChanged = True
            End If

            If current = total Then
                FinishAction(PrepareActionType)
                hasChanged = True
            End If

            ' The action's progress is mapped onto the bar's 0..500 range and rounded up. For
            ' example, current 1 of total 3 gives 167. total must be above zero, and current must
            ' stay within 0..total, or the value falls outside the bar's range.
            Dim curvalue As Integer = Math.Ceiling((current * PrepareProgressBar.Maximum) / total)

            If curvalue <> PrepareProgressBar.Value Then
                PrepareProgressBar.Value = curvalue
                SetReportText(PrepareActionType, PrepareReport)
                hasChanged = True
            End If

        End If

        If hasChanged OrElse forceRefresh Then _currentInstance.Refresh()
    End Sub

    Private Sub SetReportText(PrepareActionType As PrepareActionType, PrepareReport As IPrepareReport)

        For i As Integer = 0 To PrepareActionsTableLayout.RowCount - 1 Step +1
            Dim currentLbl = DirectCast(PrepareActionsTableLayout.GetControlFromPosition(0, i), Label)
            ' Rows are found by their label text. Two actions with the same description would both
            ' match the first row.
            If currentLbl.Text = GetPrepareActionTypeDescription(PrepareActionType) Then
                SetReportText(i, PrepareReport)
                Exit For
            End If
        Next
    End Sub

    Private Sub SetReportText(index As Integer,
                              ByVal PrepareReport As IPrepareReport,
                              Optional ByVal [error] As Boolean = False)
        Dim currentReportLbl As Label
        ' Column 0 holds the description, column 1 the status icon and column 2 the report. The
        ' report label is created on first use.
        currentReportLbl = DirectCast(PrepareActionsTableLayout.GetControlFromPosition(2, index), Label)

        If currentReportLbl Is Nothing Then
            currentReportLbl = New Label With {.AutoSize = True}
            PrepareActionsTableLayout.Controls.Add(currentReportLbl, 2, index)
        End If

        If PrepareReport IsNot Nothing Then
            currentReportLbl.Text = PrepareReport.Report([error])
        Else
            currentReportLbl.Text = Messages.Instance.Excel.Modeling.Clean.CleanReport.NotUnexecuted
        End If
    End Sub

    ''' <summary>
    ''' Sets the state of the given PrepareActionType to "finished".
    ''' </summary>
    ''' <param name="PrepareActionType">The PrepareActionType we want to finish.</param>
    Private Sub FinishAction(ByVal PrepareActionType As PrepareActionType)
        Dim image As Image = SuccessImage

        For i As Integer = 0 To PrepareActionsTableLayout.RowCount - 1 Step +1

            Dim currentLbl = DirectCast(PrepareActionsTableLayout.GetControlFromPosition(0, i), Label)

            If currentLbl.Text = GetPrepareActionTypeDescription(PrepareActionType) Then
                currentLbl.Font = New Font(currentLbl.Font, FontStyle.Regular)

                ' An icon already in the cell is kept, so a warning or error set earlier is not
                ' replaced by a check mark.
                If PrepareActionsTableLayout.GetControlFromPosition(1, i) Is Nothing Then
                    Dim picturebx As PictureBox = GetPictureBox(image)
                    PrepareActionsTableLayout.Controls.Add(picturebx, 1, i)
                End If
                Dim PrepareReport As IPrepareReport = Nothing
                _PrepareActionTypesReports.TryGetValue(PrepareActionType, PrepareReport)
                SetReportText(i, PrepareReport)

                Exit For
            End If

        Next
    End Sub

    ''' <summary>
    ''' Sets the state of the given PrepareActionType to "failed".
    ''' </summary>
    ''' <param name="PrepareActionType">The PrepareActionType we want to fail.</param>
    ''' <remarks>
    ''' The PrepareActionType to update must be one of the initial PrepareActions OR be initialized first.
    ''' </remarks>
    Friend Sub FailAction(ByVal PrepareActionType As PrepareActionType, Optional ByVal [error] As Boolean = False)
        Dim image As Image
        If [error] Then
            image = ErrorImage
        Else
            image = WarningImage
        End If

        'Marks PrepareActionType as "failed".
        For i As Integer = 0 To PrepareActionsTableLayout.RowCount - 1 Step +1

            Dim currentLbl = DirectCast(PrepareActionsTableLayout.GetControlFromPosition(0, i), Label)

            If currentLbl.Text = GetPrepareActionTypeDescription(PrepareActionType) Then
                Dim currentPictureBox = DirectCast(PrepareActionsTableLayout.GetControlFromPosition(1, i), PictureBox)

                If currentPictureBox Is Nothing Then
                    currentPictureBox = GetPictureBox(image)
                    PrepareActionsTableLayout.Controls.Add(currentPictureBox, 1, i)
                Else
                    currentPictureBox.Image = image
                End If

                Dim PrepareReport As IPrepareReport = Nothing
                _PrepareActionTypesReports.TryGetValue(PrepareActionType, PrepareReport)
                SetReportText(i, PrepareReport, [error])

                Exit For
            End If
        Next
    End Sub

    Private Function GetPictureBox(ByVal image As Image) As PictureBox
        Dim currentPictureBox As New PictureBox
        With currentPictureBox
            .Image = image
            .TabStop = False
            .SizeMode = PictureBoxSizeMode.StretchImage
            ' The 64 px source images are stretched down to 11 px to fit a text row.
            .Width = 11
            .Height = 11
            .Margin = New Padding(3, 0, 0, 0)
        End With
        Return currentPictureBox
    End Function

    ''' <summary>
    ''' Marks failed the PrepareActions that are currently executing, then marks complete all the others.
    ''' </summary>
    Private Sub FinishAllActions(ByVal [success] As Boolean)
        Dim image As Image
        If [success] Then
            image = SuccessImage
        Else
            image = WarningImage
        End If

        Try
            For i As Integer = 0 To PrepareActionsTableLayout.RowCount - 1 Step +1

                Dim currentLbl = DirectCast(PrepareActionsTableLayout.GetControlFromPosition(0, i), Label)
                Dim currentPictureBox = DirectCast(PrepareActionsTableLayout.GetControlFromPosition(1, i), PictureBox)

                ' Bold marks the action that was running when the form finished.
                If currentLbl.Font.Bold Then
                    currentLbl.Font = New Font(currentLbl.Font, FontStyle.Regular)
                End If

                ' Rows that already have an icon keep it. Only rows never finished or failed get
                ' the final image.
                If currentPictureBox Is Nothing Then
                    currentPictureBox = GetPictureBox(image)
                    PrepareActionsTableLayout.Controls.Add(currentPictureBox, 1, i)
                    ' On failure, rows that never finished show the not-executed message instead
                    ' of a stale report.
                    If Not [success] Then SetReportText(i, Nothing)

                End If
            Next
        Catch ex As Exception
            Log.[Error]("Prepare : bug in FinishAllActions", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Highlights the given sheet on the form.
    ''' </summary>
    ''' <param name="PrepareActionType">The PrepareActionType we want to highlight.</param>
    ''' <remarks>
    ''' The sheet to update must be one of the initial PrepareActions.
    ''' </remarks>
    Private Sub HighlightAction(ByVal PrepareActionType As PrepareActionType)

        For i As Integer = 0 To PrepareActionsTableLayout.RowCount - 1 Step +1

            Dim currentLbl = DirectCast(PrepareActionsTableLayout.GetControlFromPosition(0, i), Label)

            If currentLbl.Text = GetPrepareActionTypeDescription(PrepareActionType) Then
                currentLbl.Font = New Font(currentLbl.Font, FontStyle.Bold)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Indicates to the form that we're done.
    ''' </summary>
    Friend Sub Done()
        If _lastUpdatedPrepareActionType <> 0 Then FinishAction(_lastUpdatedPrepareActionType)
        DisplayFinalReport()
        Finish(True)
    End Sub

    Friend Sub Fail()
        ' The running action gets the error icon before Finish(False) marks every other unmarked
        ' row with a warning.
        If _lastUpdatedPrepareActionType <> 0 Then FailAction(_lastUpdatedPrepareActionType, True)
        DisplayFailReport()
        Finish(False)
    End Sub

    Private Sub Finish(success As Boolean)
        'Has to be in that order otherwise for some reason OkCancelButton is trimmed
        OkCancelButton.Visible = True
        PrepareProgressBar.Visible = False
        ' The form only becomes draggable once work has ended.
        MakeMovable()
        FinishAllActions(success)
        TopMost = True
    End Sub


    Private Sub DisplayFailReport()
        Try
            SuspendLayout()
            'Add failedText and failedActionReport
            'Add "Operation failed" message

            labelTitle.Text = Messages.Instance.Excel.Modeling.Clean.FailedShortMessage
            ' The title moves into the white area where the table started. The table is shifted
            ' down below the added lines.
            labelTitle.Top = PrepareActionsTableLayout.Top + 5
            labelTitle.BackColor = Color.White
            labelTitle.Left += MyDefaultMargin

            Dim failedActionReport As New Label With
                {
                    .Top = labelTitle.Top + LineHeight,
                    .Left = labelTitle.Left,
                    .AutoSize = True,
                    .BackColor = Color.White
                }

            With failedActionReport
                If _lastUpdatedPrepareActionType = PrepareActionType.NoAction Then
                    ' With no action running there is nothing to name, so the label takes no
                    ' vertical space.
                    .Height = 0
                Else
                    .Text = String.Format(Messages.Instance.Excel.Modeling.Clean.FinalReport.FailedAction,
                                                            PrepareActions(_lastUpdatedPrepareActionType).Description)
                End If


            End With

            Controls.Add(failedActionReport)

            PrepareActionsTableLayout.Top = failedActionReport.Top + failedActionReport.Height + MyDefaultMargin

            ResizeShiftAndCenter()
        Finally
            ResumeLayout()
        End Try
    End Sub

    Private Sub DisplayFinalReport()
        Try
            SuspendLayout()
            labelTitle.Top = PrepareActionsTableLayout.Top + 5
            labelTitle.BackColor = Color.White
            labelTitle.Left += MyDefaultMargin
            labelTitle.Text = _finalReport.TimeSpent
            Dim progressLabelXPos As Integer = labelTitle.Left 'Both progress bar and the final report label are on the X axis
            ' Example: SizeRatio 0.35 gives 35, so the label shows a 65 reduction and the bar
            ' fills to 35. A ratio of 1.2 gives a reduction of -20, and the bar is capped at its
            ' maximum of 100.
            Dim oldvalue As Integer = (_finalReport.SizeRatio * 100)
            Dim progressSizeValue As Integer = 100 - oldvalue
            Dim progressSizeValueCapped As Integer = Math.Min(oldvalue, 100)

            Dim finalActionReport As New Label With
                {
                    .Text = String.Format(Messages.Instance.Excel.Modeling.Clean.FinalReport.FileSizeReduction,
                                          progressSizeValue, _finalReport.OldSize, _finalReport.NewSize),
                    .Top = labelTitle.Top + LineHeight,
                    .Left = progressLabelXPos,
                    .AutoSize = True,
                    .BackColor = Color.White
                }

            Dim progressDisplay As New NewProgressBar With
                {
                    .Style = ProgressBarStyle.Blocks,
                    .Value = progressSizeValueCapped,
                    .Left = progressLabelXPos,
                    .Top = finalActionReport.Top + LineHeight,
                    .BackColor = Color.SkyBlue,
                    .ForeColor = Color.DodgerBlue,
                    .BackColor2 = Color.AliceBlue,
                    .ForeColor2 = Color.LightBlue,
                    .Height = 15,
                    .Width = WhiteRectangle.Width - 20
                }

            Controls.Add(finalActionReport)
            Controls.Add(progressDisplay)

            ' Controls added later sit behind the ones added before, including WhiteRectangle.
            ' They must be brought forward to be visible.
            finalActionReport.BringToFront()
            progressDisplay.BringToFront()

            ' The action table is pushed below the new bar, and ResizeShiftAndCenter then lays out
            ' the rest from the table's new position.
            PrepareActionsTableLayout.Top = progressDisplay.Top + progressDisplay.Height + MyDefaultMargin - 5

            ResizeShiftAndCenter()
        Finally
            ResumeLayout()
        End Try
    End Sub

    ''' <summary>
    ''' New class to display dual colors
    ''' </summary>
    Private Class NewProgressBar
        Inherits ProgressBar

        Public Property BackColor2 As Color
        Public Property ForeColor2 As Color


        ''' <summary>
        ''' UserPaint must be set or OnPaint is never called for a ProgressBar.
        ''' </summary>
        Public Sub New()
            'REM The next line is required as we override OnPaint 
            SetStyle(ControlStyles.UserPaint, True)
        End Sub


        ''' <summary>
        ''' DISABLES the (erase) of the background to avoid flickering
        ''' </summary>
        ''' <param name="pevent"></param>
        ''' <remarks></remarks>
        Protected Overrides Sub OnPaintBackground(ByVal pevent As PaintEventArgs)
            'REM Do not do anything here
        End Sub

        Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
            ' Everything is drawn into a bitmap and copied in one call. Together with the empty
            ' OnPaintBackground, this avoids flicker.
            Using bmp As Bitmap = New Bitmap(Me.Width, Me.Height)
                Using g As Graphics = Graphics.FromImage(bmp)
                    ' Paint the background
                    Dim leftRectangle As Rectangle = New Rectangle(0, 0, Me.Width, Me.Height)

                    ' Without visual styles no themed frame is drawn, and only the two gradients
                    ' appear.
                    If ProgressBarRenderer.IsSupported Then
                        ProgressBarRenderer.DrawHorizontalBar(g, leftRectangle)

                    End If

                    ' Calculate the width of the progress rectangle
                    leftRectangle.Inflate(New Size(-2, -2))
                    ' Example: a 300 px bar inflates to 296, and at Value 35 of Maximum 100 the
                    ' filled part is 103 px wide.
                    leftRectangle.Width = CType(leftRectangle.Width * (CType(Value, Double) / CType(Maximum, Double)), Int32)
                    If (leftRectangle.Width = 0) Then
                        leftRectangle.Width = 1
                    End If ' Otherwise the brush below fails (zero width)

                    ' Draw the progress rectangle 
                    Dim brush2 As LinearGradientBrush = New LinearGradientBrush(leftRectangle, BackColor, ForeColor, LinearGradientMode.Vertical)
                    g.FillRectangle(brush2, 2, 2, leftRectangle.Width, leftRectangle.Height)

                    'Draw rightrectangle slightly slower
                    Dim rightRectangle As Rectangle = New Rectangle(0, 0, Me.Width, Me.Height)
                    rightRectangle.Inflate(New Size(-2, -2))
                    ' The rest of the width is filled from the right edge. With the same numbers
                    ' this is 192 px, starting at x 106.
                    rightRectangle.Width = CType(rightRectangle.Width * (1 - (CType(Value, Double) / CType(Maximum, Double))), Int32)
                    If (rightRectangle.Width > 0) Then
                        'Its just the same as rightRectangle.X += (int)(rightRectangle.Width * ((double)Value / (double)Maximum))
                        rightRectangle.Location = New Point(Me.Width - rightRectangle.Width - 2, rightRectangle.Top)

                        Dim brush2r As LinearGradientBrush = New LinearGradientBrush(rightRectangle, BackColor2, ForeColor2, LinearGradientMode.Vertical)
                        g.FillRectangle(brush2r, rightRectangle.Left, rightRectangle.Top, rightRectangle.Width, rightRectangle.Height)
                    End If

                    'Finally draw the iamge 
                    e.Graphics.DrawImage(bmp, 0, 0)
                End Using
            End Using
        End Sub
    End Class

    ''' <summary>
    ''' Center the wizard window and display it (non blocking)
    ''' </summary>
    ''' <param name="PrepareFormInstance"></param>
    Public Overloads Sub Show(PrepareFormInstance As PrepareForm)

        ' The calling form is hidden, so only this window stays on screen during the work.
        PrepareFormInstance.Hide()

        SetDesktopLocation(PrepareFormInstance.DesktopLocation.X, PrepareFormInstance.DesktopLocation.Y)
        CenterToScreen()
        Show(New ManagedWindow(IntPtr.Zero))

        ' An active workbook must exist, or Activate fails on Nothing.
        Dim wb As MsExcel.Workbook = Engine.Excel.Application.ActiveWorkbook
        ' Screen updating is switched on just long enough for Excel to repaint behind the window,
        ' then off again while the work runs.
        Engine.Excel.Application.ScreenUpdating = True
        wb.Activate()
        TopMost = True
        Refresh()
        Engine.Excel.Application.ScreenUpdating = False

    End Sub

    Private Sub ResizeShiftAndCenter()
        ' Order matters here. The button follows the table, and the white area and the form height
        ' both follow the button.
        OkCancelButton.Top = PrepareActionsTableLayout.Top + PrepareActionsTableLayout.Height + MyDefaultMargin
        WhiteRectangle.Height = OkCancelButton.Top - WhiteRectangle.Top - MyDefaultMargin
        Me.Height = OkCancelButton.Top + OkCancelButton.Height + MyDefaultMargin

        CenterToScreen()
    End Sub

    ''' <summary>
    ''' Closes PrepareWaitForm when the user presses "OK".
    ''' </summary>
    Private Sub OkButton_Click(sender As Object, e As EventArgs) Handles OkCancelButton.Click
        ' Terminate also clears the shared instance, so GetInstance returns Nothing afterwards.
        Terminate()
    End Sub

End Class
End Namespace
