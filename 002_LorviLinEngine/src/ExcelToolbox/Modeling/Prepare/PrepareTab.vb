' A partial WinForms tab collects the workbook-preparation steps the user ticks and sends them as
' one list to Engine.Excel.TryPrepare after logging a launch event. The constructor builds and
' labels the controls under the product's UI culture, then restores the caller's culture. Zoom
' reads and writes the shared PrepareSettings singleton, so the combo box choice is kept there
' rather than on the tab. CheckedChanged handlers make three deletion options depend on the
' formula-to-values option, and the zoom list depend on the reset-zoom option.
Imports System.Globalization
Imports LorviLin.Common.Language
Imports LorviLin.Stats.Tracking

Namespace ExcelToolbox.Modeling.Prepare
Partial Friend Class PrepareTab
    Public Property Zoom As Integer
        Get
            Return PrepareSettings.Instance.Zoom
        End Get
        Set(value As Integer)
            PrepareSettings.Instance.Zoom = value
        End Set
    End Property
    
    ''' <summary>
    ''' A new list of preset percentages is built on each read and bound as the combo box data
    ''' source.
    ''' </summary>
    Private Shared ReadOnly Property Zooms As List(Of Integer)
        Get
            Return New List(Of Integer) From {10, 30, 50, 70, 80, 90, 100, 110, 120, 130, 150, 200, 300, 400}
        End Get
    End Property
    
    Public Sub New()
        Dim currentCulture As CultureInfo = Threading.Thread.CurrentThread.CurrentUICulture
        ' Designer resources and message texts resolve against the thread's UI culture, so the
        ' product culture must be in place before InitializeComponent and Initialize run.
        Threading.Thread.CurrentThread.CurrentUICulture = LangManager.LorviLinUICulture
        InitializeComponent()
        Initialize()
        Threading.Thread.CurrentThread.CurrentUICulture = currentCulture
    End Sub
    
    Private Sub Initialize()
        ' The stored zoom is read before binding, because setting DataSource can raise
        ' SelectedIndexChanged. That handler writes the selected item back into the setting and
        ' would overwrite the stored zoom.
        Dim progressiveZoom As Integer = Me.Zoom
        Me.ZoomComboBox.DataSource = Zooms
        Me.ZoomComboBox.SelectedItem = progressiveZoom
        
        ' Each checkbox and its tooltip icon title share one localized description from the
        ' clean-action messages.
        Dim cleanActionMessages As UiMessages.ExcelMessages.ModelingMessages.CleanMessages.CleanActionMessages = Messages.Instance.Excel.Modeling.Clean.CleanAction
        Me.SelectFirstCells.Text = cleanActionMessages.SelectFirstCellDescription
        Me.SelectFirstCellToolTipIcon.ToolTipTitle = cleanActionMessages.SelectFirstCellDescription
        Me.SelectFirstSheet.Text = cleanActionMessages.SelectFirstSheetDescription
        Me.SelectFirstSheetToolTipIcon.ToolTipTitle = cleanActionMessages.SelectFirstSheetDescription
        Me.FormulasToValues.Text = cleanActionMessages.RemoveFormulasDescription
        Me.FormulasToValuesToolTipIcon.ToolTipTitle = cleanActionMessages.RemoveFormulasDescription
        
        Me.DeleteNames.Text = cleanActionMessages.DeleteAllNamesDescription
        Me.DeleteNamesToolTipIcon.ToolTipTitle = cleanActionMessages.DeleteAllNamesDescription
        Me.DeleteHidden.Text = cleanActionMessages.DeleteHiddenRowsColumnsAndSheetsDescription
        Me.DeleteHiddenToolTipIcon.ToolTipTitle = cleanActionMessages.DeleteHiddenRowsColumnsAndSheetsDescription
        Me.RemoveLinks.Text = cleanActionMessages.RemoveAllLinksDescription
        Me.RemoveLinksToolTipIcon.ToolTipTitle = cleanActionMessages.RemoveAllLinksDescription
        
        Me.ResetZoom.Text = cleanActionMessages.ZoomResetDescription
        Me.ResetZoomToolTipIcon.ToolTipTitle = cleanActionMessages.ZoomResetDescription
        Me.RemoveWatches.Text = cleanActionMessages.RemoveWatchesDescription
        Me.RemoveWatchesToolTipIcon.ToolTipTitle = cleanActionMessages.RemoveWatchesDescription
        Me.RemoveComments.Text = cleanActionMessages.RemoveCommentsDescription
        Me.RemoveCommentsToolTipIcon.ToolTipTitle = cleanActionMessages.RemoveCommentsDescription
        Me.RemoveAutocolor.Text = cleanActionMessages.RemoveAutocolorDescription
        Me.RemoveAutocolorToolTipIcon.ToolTipTitle = cleanActionMessages.RemoveAutocolorDescription
    End Sub
    
	Private Sub PrepareButton_Click(sender As Object, e As EventArgs) Handles PrepareButton.Click
		' Actions are added in the order of the checks below. With every box ticked, the list
		' starts SelectFirstCell, SelectFirstSheet, RemoveFormulas, DeleteAllNames, and ends with
		' RemoveAutocolor.
		Dim actions As New List(Of PrepareActionType)
        If Me.SelectFirstCells.Checked Then
            actions.Add(PrepareActionType.SelectFirstCell)
        End If
        If Me.SelectFirstSheet.Checked Then
            actions.Add(PrepareActionType.SelectFirstSheet)
        End If
        If Me.FormulasToValues.Checked Then
            actions.Add(PrepareActionType.RemoveFormulas)
            ' The three deletion actions are nested, so they are added only when
            ' formulas-to-values is checked, even if their own boxes are still ticked.
            If Me.DeleteNames.Checked Then
                actions.Add(PrepareActionType.DeleteAllNames)
            End If
            If Me.DeleteHidden.Checked Then
                actions.Add(PrepareActionType.DeleteHiddenRowsColumnsAndSheets)
            End If
            If Me.RemoveLinks.Checked Then
                actions.Add(PrepareActionType.RemoveAllLinks)
            End If
        End If
        If Me.ResetZoom.Checked Then
            actions.Add(PrepareActionType.ZoomReset)
        End If
        If Me.RemoveWatches.Checked Then
            actions.Add(PrepareActionType.RemoveWatches)
        End If
        If Me.RemoveComments.Checked Then
            actions.Add(PrepareActionType.RemoveComments)
        End If
        If Me.RemoveAutocolor.Checked Then
            actions.Add(PrepareActionType.RemoveAutocolor)
        End If

        ' The launch is tracked and TryPrepare is called even when no box is checked, which passes
        ' an empty list.
        StatsTracker.TrackSingleAction(LorviLinActions.XLSPrepareLaunch)
        Engine.Excel.TryPrepare(actions)
	End Sub

    Private Sub FormulasToValues_CheckedChanged(sender As Object, e As EventArgs) Handles FormulasToValues.CheckedChanged
        Dim isChecked As Boolean = DirectCast(sender, CheckBox).Checked
        ' Unchecking clears the dependent boxes before they are disabled, so no hidden selection
        ' remains.
        If Not isChecked Then
            Me.DeleteNames.Checked = False
            Me.DeleteHidden.Checked = False
            Me.RemoveLinks.Checked = False
        End If
        Me.DeleteNames.Enabled = isChecked
        Me.DeleteHidden.Enabled = isChecked
        Me.RemoveLinks.Enabled = isChecked
    End Sub

    Private Sub ComboBox1_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ZoomComboBox.SelectedIndexChanged
        ' The selected boxed Integer is unboxed and written straight into the shared setting.
        Me.Zoom = CType(Me.ZoomComboBox.SelectedItem, Integer)
    End Sub

    Private Sub ResetZoom_CheckedChanged(sender As Object, e As EventArgs) Handles ResetZoom.CheckedChanged
        ' Zoom can be changed only while reset-zoom is checked. A value picked earlier stays in
        ' the setting after the combo is disabled.
        Me.ZoomComboBox.Enabled = Me.ResetZoom.Checked
    End Sub
End Class
End Namespace
