Namespace ExcelToolbox.Modeling.Prepare
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
<System.Reflection.Obfuscation(Exclude:=True, Feature:="default", ApplyToMembers:=False)> _
Partial Class PrepareTab
    Inherits System.Windows.Forms.UserControl

    'UserControl remplace la méthode Dispose pour nettoyer la liste des composants.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Requise par le Concepteur Windows Form
    Private components As System.ComponentModel.IContainer

    'REMARQUE : la procédure suivante est requise par le Concepteur Windows Form
    'Elle peut être modifiée à l'aide du Concepteur Windows Form.  
    'Ne la modifiez pas à l'aide de l'éditeur de code.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(PrepareTab))
        Me.LorviLinGroupBox1 = New LorviLin.Engine.Tools.UI.CustomControls.LorviLinGroupBox()
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.RemoveAutocolorToolTipIcon = New LorviLin.Engine.Tools.UI.CustomControls.LorviLinCleverToolTipIcon()
        Me.SelectFirstCellToolTipIcon = New LorviLin.Engine.Tools.UI.CustomControls.LorviLinCleverToolTipIcon()
        Me.RemoveWatches = New System.Windows.Forms.CheckBox()
        Me.RemoveWatchesToolTipIcon = New LorviLin.Engine.Tools.UI.CustomControls.LorviLinCleverToolTipIcon()
        Me.SelectFirstSheetToolTipIcon = New LorviLin.Engine.Tools.UI.CustomControls.LorviLinCleverToolTipIcon()
        Me.FormulasToValuesToolTipIcon = New LorviLin.Engine.Tools.UI.CustomControls.LorviLinCleverToolTipIcon()
        Me.RemoveCommentsToolTipIcon = New LorviLin.Engine.Tools.UI.CustomControls.LorviLinCleverToolTipIcon()
        Me.ResetZoomToolTipIcon = New LorviLin.Engine.Tools.UI.CustomControls.LorviLinCleverToolTipIcon()
        Me.RemoveComments = New System.Windows.Forms.CheckBox()
        Me.SelectFirstCells = New System.Windows.Forms.CheckBox()
        Me.SelectFirstSheet = New System.Windows.Forms.CheckBox()
        Me.FormulasToValues = New System.Windows.Forms.CheckBox()
        Me.TableLayoutPanel3 = New System.Windows.Forms.TableLayoutPanel()
        Me.ResetZoom = New System.Windows.Forms.CheckBox()
        Me.ZoomComboBox = New System.Windows.Forms.ComboBox()
        Me.RemoveAutocolor = New System.Windows.Forms.CheckBox()
        Me.DeleteNamesToolTipIcon = New LorviLin.Engine.Tools.UI.CustomControls.LorviLinCleverToolTipIcon()
        Me.DeleteHiddenToolTipIcon = New LorviLin.Engine.Tools.UI.CustomControls.LorviLinCleverToolTipIcon()
        Me.RemoveLinksToolTipIcon = New LorviLin.Engine.Tools.UI.CustomControls.LorviLinCleverToolTipIcon()
        Me.DeleteNames = New System.Windows.Forms.CheckBox()
        Me.DeleteHidden = New System.Windows.Forms.CheckBox()
        Me.RemoveLinks = New System.Windows.Forms.CheckBox()
        Me.PrepareButton = New LorviLin.Engine.Tools.UI.CustomControls.LorviLinButton()
        Me.PrepareButtonToolTip = New LorviLin.Engine.Tools.UI.CustomControls.LorviLinToolTip(Me.components)
        Me.PrepareTextBox = New System.Windows.Forms.TextBox()
        Me.LorviLinGroupBox1.SuspendLayout()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.TableLayoutPanel3.SuspendLayout()
        Me.SuspendLayout()
        '
        'LorviLinGroupBox1
        '
        resources.ApplyResources(Me.LorviLinGroupBox1, "LorviLinGroupBox1")
        Me.LorviLinGroupBox1.BackColor = System.Drawing.Color.White
        Me.LorviLinGroupBox1.Controls.Add(Me.TableLayoutPanel1)
        Me.LorviLinGroupBox1.Name = "LorviLinGroupBox1"
        Me.LorviLinGroupBox1.TabStop = False
        '
        'TableLayoutPanel1
        '
        resources.ApplyResources(Me.TableLayoutPanel1, "TableLayoutPanel1")
        Me.TableLayoutPanel1.Controls.Add(Me.RemoveAutocolorToolTipIcon, 0, 10)
        Me.TableLayoutPanel1.Controls.Add(Me.SelectFirstCellToolTipIcon, 0, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.RemoveWatches, 1, 8)
        Me.TableLayoutPanel1.Controls.Add(Me.RemoveWatchesToolTipIcon, 0, 8)
        Me.TableLayoutPanel1.Controls.Add(Me.SelectFirstSheetToolTipIcon, 0, 2)
        Me.TableLayoutPanel1.Controls.Add(Me.FormulasToValuesToolTipIcon, 0, 3)
        Me.TableLayoutPanel1.Controls.Add(Me.RemoveCommentsToolTipIcon, 0, 9)
        Me.TableLayoutPanel1.Controls.Add(Me.ResetZoomToolTipIcon, 0, 7)
        Me.TableLayoutPanel1.Controls.Add(Me.RemoveComments, 1, 9)
        Me.TableLayoutPanel1.Controls.Add(Me.SelectFirstCells, 1, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.SelectFirstSheet, 1, 2)
        Me.TableLayoutPanel1.Controls.Add(Me.FormulasToValues, 1, 3)
        Me.TableLayoutPanel1.Controls.Add(Me.TableLayoutPanel3, 1, 7)
        Me.TableLayoutPanel1.Controls.Add(Me.RemoveAutocolor, 1, 10)
        Me.TableLayoutPanel1.Controls.Add(Me.DeleteNamesToolTipIcon, 0, 4)
        Me.TableLayoutPanel1.Controls.Add(Me.DeleteHiddenToolTipIcon, 0, 5)
        Me.TableLayoutPanel1.Controls.Add(Me.RemoveLinksToolTipIcon, 0, 6)
        Me.TableLayoutPanel1.Controls.Add(Me.DeleteNames, 1, 4)
        Me.TableLayoutPanel1.Controls.Add(Me.DeleteHidden, 1, 5)
        Me.TableLayoutPanel1.Controls.Add(Me.RemoveLinks, 1, 6)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        '
        'RemoveAutocolorToolTipIcon
        '
        Me.RemoveAutocolorToolTipIcon.BackColor = System.Drawing.Color.Transparent
        resources.ApplyResources(Me.RemoveAutocolorToolTipIcon, "RemoveAutocolorToolTipIcon")
        Me.RemoveAutocolorToolTipIcon.Name = "RemoveAutocolorToolTipIcon"
        Me.RemoveAutocolorToolTipIcon.ToolTipTextColor = System.Drawing.Color.DimGray
        Me.RemoveAutocolorToolTipIcon.ToolTipTitleColor = System.Drawing.Color.FromArgb(CType(CType(93, Byte), Integer), CType(CType(93, Byte), Integer), CType(CType(93, Byte), Integer))
        '
        'SelectFirstCellToolTipIcon
        '
        Me.SelectFirstCellToolTipIcon.BackColor = System.Drawing.Color.Transparent
        resources.ApplyResources(Me.SelectFirstCellToolTipIcon, "SelectFirstCellToolTipIcon")
        Me.SelectFirstCellToolTipIcon.Name = "SelectFirstCellToolTipIcon"
        Me.SelectFirstCellToolTipIcon.ToolTipTextColor = System.Drawing.Color.DimGray
        Me.SelectFirstCellToolTipIcon.ToolTipTitleColor = System.Drawing.Color.FromArgb(CType(CType(93, Byte), Integer), CType(CType(93, Byte), Integer), CType(CType(93, Byte), Integer))
        '
        'RemoveWatches
        '
        resources.ApplyResources(Me.RemoveWatches, "RemoveWatches")
        Me.RemoveWatches.Checked = True
        Me.RemoveWatches.CheckState = System.Windows.Forms.CheckState.Checked
        Me.RemoveWatches.Name = "RemoveWatches"
        Me.RemoveWatches.UseVisualStyleBackColor = True
        '
        'RemoveWatchesToolTipIcon
        '
        Me.RemoveWatchesToolTipIcon.BackColor = System.Drawing.Color.Transparent
        resources.ApplyResources(Me.RemoveWatchesToolTipIcon, "RemoveWatchesToolTipIcon")
        Me.RemoveWatchesToolTipIcon.Name = "RemoveWatchesToolTipIcon"
        Me.RemoveWatchesToolTipIcon.ToolTipTextColor = System.Drawing.Color.DimGray
        Me.RemoveWatchesToolTipIcon.ToolTipTitleColor = System.Drawing.Color.FromArgb(CType(CType(93, Byte), Integer), CType(CType(93, Byte), Integer), CType(CType(93, Byte), Integer))
        '
        'SelectFirstSheetToolTipIcon
        '
        Me.SelectFirstSheetToolTipIcon.BackColor = System.Drawing.Color.Transparent
        resources.ApplyResources(Me.SelectFirstSheetToolTipIcon, "SelectFirstSheetToolTipIcon")
        Me.SelectFirstSheetToolTipIcon.Name = "SelectFirstSheetToolTipIcon"
        Me.SelectFirstSheetToolTipIcon.ToolTipTextColor = System.Drawing.Color.DimGray
        Me.SelectFirstSheetToolTipIcon.ToolTipTitleColor = System.Drawing.Color.FromArgb(CType(CType(93, Byte), Integer), CType(CType(93, Byte), Integer), CType(CType(93, Byte), Integer))
        '
        'FormulasToValuesToolTipIcon
        '
        Me.FormulasToValuesToolTipIcon.BackColor = System.Drawing.Color.Transparent
        resources.ApplyResources(Me.FormulasToValuesToolTipIcon, "FormulasToValuesToolTipIcon")
        Me.FormulasToValuesToolTipIcon.Name = "FormulasToValuesToolTipIcon"
        Me.FormulasToValuesToolTipIcon.ToolTipTextColor = System.Drawing.Color.DimGray
        Me.FormulasToValuesToolTipIcon.ToolTipTitleColor = System.Drawing.Color.FromArgb(CType(CType(93, Byte), Integer), CType(CType(93, Byte), Integer), CType(CType(93, Byte), Integer))
        '
        'RemoveCommentsToolTipIcon
        '
        Me.RemoveCommentsToolTipIcon.BackColor = System.Drawing.Color.Transparent
        resources.ApplyResources(Me.RemoveCommentsToolTipIcon, "RemoveCommentsToolTipIcon")
        Me.RemoveCommentsToolTipIcon.Name = "RemoveCommentsToolTipIcon"
        Me.RemoveCommentsToolTipIcon.ToolTipTextColor = System.Drawing.Color.DimGray
        Me.RemoveCommentsToolTipIcon.ToolTipTitleColor = System.Drawing.Color.FromArgb(CType(CType(93, Byte), Integer), CType(CType(93, Byte), Integer), CType(CType(93, Byte), Integer))
        '
        'ResetZoomToolTipIcon
        '
        Me.ResetZoomToolTipIcon.BackColor = System.Drawing.Color.Transparent
        resources.ApplyResources(Me.ResetZoomToolTipIcon, "ResetZoomToolTipIcon")
        Me.ResetZoomToolTipIcon.Name = "ResetZoomToolTipIcon"
        Me.ResetZoomToolTipIcon.ToolTipTextColor = System.Drawing.Color.DimGray
        Me.ResetZoomToolTipIcon.ToolTipTitleColor = System.Drawing.Color.FromArgb(CType(CType(93, Byte), Integer), CType(CType(93, Byte), Integer), CType(CType(93, Byte), Integer))
        '
        'RemoveComments
        '
        resources.ApplyResources(Me.RemoveComments, "RemoveComments")
        Me.RemoveComments.Checked = True
        Me.RemoveComments.CheckState = System.Windows.Forms.CheckState.Checked
        Me.RemoveComments.Name = "RemoveComments"
        Me.RemoveComments.UseVisualStyleBackColor = True
        '
        'SelectFirstCells
        '
        resources.ApplyResources(Me.SelectFirstCells, "SelectFirstCells")
        Me.SelectFirstCells.Checked = True
        Me.SelectFirstCells.CheckState = System.Windows.Forms.CheckState.Checked
        Me.SelectFirstCells.Name = "SelectFirstCells"
        Me.SelectFirstCells.UseVisualStyleBackColor = True
        '
        'SelectFirstSheet
        '
        resources.ApplyResources(Me.SelectFirstSheet, "SelectFirstSheet")
        Me.SelectFirstSheet.Checked = True
        Me.SelectFirstSheet.CheckState = System.Windows.Forms.CheckState.Checked
        Me.SelectFirstSheet.Name = "SelectFirstSheet"
        Me.SelectFirstSheet.UseVisualStyleBackColor = True
        '
        'FormulasToValues
        '
        resources.ApplyResources(Me.FormulasToValues, "FormulasToValues")
        Me.FormulasToValues.Name = "FormulasToValues"
        Me.FormulasToValues.UseVisualStyleBackColor = True
        '
        'TableLayoutPanel3
        '
        resources.ApplyResources(Me.TableLayoutPanel3, "TableLayoutPanel3")
        Me.TableLayoutPanel3.Controls.Add(Me.ResetZoom, 0, 0)
        Me.TableLayoutPanel3.Controls.Add(Me.ZoomComboBox, 1, 0)
        Me.TableLayoutPanel3.Name = "TableLayoutPanel3"
        '
        'ResetZoom
        '
        resources.ApplyResources(Me.ResetZoom, "ResetZoom")
        Me.ResetZoom.Name = "ResetZoom"
        Me.ResetZoom.UseVisualStyleBackColor = True
        '
        'ZoomComboBox
        '
        Me.ZoomComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ZoomComboBox.FormattingEnabled = True
        resources.ApplyResources(Me.ZoomComboBox, "ZoomComboBox")
        Me.ZoomComboBox.Name = "ZoomComboBox"
        '
        'RemoveAutocolor
        '
        resources.ApplyResources(Me.RemoveAutocolor, "RemoveAutocolor")
        Me.RemoveAutocolor.Name = "RemoveAutocolor"
        Me.RemoveAutocolor.UseVisualStyleBackColor = True
        '
        'DeleteNamesToolTipIcon
        '
        Me.DeleteNamesToolTipIcon.BackColor = System.Drawing.Color.Transparent
        resources.ApplyResources(Me.DeleteNamesToolTipIcon, "DeleteNamesToolTipIcon")
        Me.DeleteNamesToolTipIcon.Name = "DeleteNamesToolTipIcon"
        Me.DeleteNamesToolTipIcon.ToolTipTextColor = System.Drawing.Color.DimGray
        Me.DeleteNamesToolTipIcon.ToolTipTitleColor = System.Drawing.Color.FromArgb(CType(CType(93, Byte), Integer), CType(CType(93, Byte), Integer), CType(CType(93, Byte), Integer))
        '
        'DeleteHiddenToolTipIcon
        '
        Me.DeleteHiddenToolTipIcon.BackColor = System.Drawing.Color.Transparent
        resources.ApplyResources(Me.DeleteHiddenToolTipIcon, "DeleteHiddenToolTipIcon")
        Me.DeleteHiddenToolTipIcon.Name = "DeleteHiddenToolTipIcon"
        Me.DeleteHiddenToolTipIcon.ToolTipTextColor = System.Drawing.Color.DimGray
        Me.DeleteHiddenToolTipIcon.ToolTipTitleColor = System.Drawing.Color.FromArgb(CType(CType(93, Byte), Integer), CType(CType(93, Byte), Integer), CType(CType(93, Byte), Integer))
        '
        'RemoveLinksToolTipIcon
        '
        Me.RemoveLinksToolTipIcon.BackColor = System.Drawing.Color.Transparent
        resources.ApplyResources(Me.RemoveLinksToolTipIcon, "RemoveLinksToolTipIcon")
        Me.RemoveLinksToolTipIcon.Name = "RemoveLinksToolTipIcon"
        Me.RemoveLinksToolTipIcon.ToolTipTextColor = System.Drawing.Color.DimGray
        Me.RemoveLinksToolTipIcon.ToolTipTitleColor = System.Drawing.Color.FromArgb(CType(CType(93, Byte), Integer), CType(CType(93, Byte), Integer), CType(CType(93, Byte), Integer))
        '
        'DeleteNames
        '
        resources.ApplyResources(Me.DeleteNames, "DeleteNames")
        Me.DeleteNames.Name = "DeleteNames"
        Me.DeleteNames.UseVisualStyleBackColor = True
        '
        'DeleteHidden
        '
        resources.ApplyResources(Me.DeleteHidden, "DeleteHidden")
        Me.DeleteHidden.Name = "DeleteHidden"
        Me.DeleteHidden.UseVisualStyleBackColor = True
        '
        'RemoveLinks
        '
        resources.ApplyResources(Me.RemoveLinks, "RemoveLinks")
        Me.RemoveLinks.Name = "RemoveLinks"
        Me.RemoveLinks.UseVisualStyleBackColor = True
        '
        'PrepareButton
        '
        resources.ApplyResources(Me.PrepareButton, "PrepareButton")
        Me.PrepareButton.Name = "PrepareButton"
        Me.PrepareButtonToolTip.SetToolTip(Me.PrepareButton, resources.GetString("PrepareButton.ToolTip"))
        Me.PrepareButton.UseVisualStyleBackColor = False
        '
        'PrepareButtonToolTip
        '
        Me.PrepareButtonToolTip.BackColor = System.Drawing.Color.White
        Me.PrepareButtonToolTip.ToolTipTextColor = System.Drawing.Color.DimGray
        Me.PrepareButtonToolTip.ToolTipTitleColor = System.Drawing.Color.FromArgb(CType(CType(93, Byte), Integer), CType(CType(93, Byte), Integer), CType(CType(93, Byte), Integer))
        '
        'PrepareTextBox
        '
        Me.PrepareTextBox.BackColor = System.Drawing.Color.White
        Me.PrepareTextBox.BorderStyle = System.Windows.Forms.BorderStyle.None
        resources.ApplyResources(Me.PrepareTextBox, "PrepareTextBox")
        Me.PrepareTextBox.Name = "PrepareTextBox"
        Me.PrepareTextBox.ReadOnly = True
        Me.PrepareTextBox.TabStop = False
        '
        'PrepareTab
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.White
        Me.Controls.Add(Me.PrepareTextBox)
        Me.Controls.Add(Me.LorviLinGroupBox1)
        Me.Controls.Add(Me.PrepareButton)
        Me.Name = "PrepareTab"
        Me.LorviLinGroupBox1.ResumeLayout(False)
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.TableLayoutPanel1.PerformLayout()
        Me.TableLayoutPanel3.ResumeLayout(False)
        Me.TableLayoutPanel3.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents RemoveComments As CheckBox
    Friend WithEvents RemoveCommentsToolTipIcon As LorviLin.Engine.Tools.UI.CustomControls.LorviLinCleverToolTipIcon
    Friend WithEvents LorviLinGroupBox1 As LorviLin.Engine.Tools.UI.CustomControls.LorviLinGroupBox
    Friend WithEvents SelectFirstCells As CheckBox
    Friend WithEvents PrepareButton As LorviLin.Engine.Tools.UI.CustomControls.LorviLinButton
    Friend WithEvents ResetZoomToolTipIcon As LorviLin.Engine.Tools.UI.CustomControls.LorviLinCleverToolTipIcon
    Friend WithEvents ResetZoom As CheckBox
    Friend WithEvents FormulasToValuesToolTipIcon As LorviLin.Engine.Tools.UI.CustomControls.LorviLinCleverToolTipIcon
    Friend WithEvents FormulasToValues As CheckBox
    Friend WithEvents SelectFirstSheetToolTipIcon As LorviLin.Engine.Tools.UI.CustomControls.LorviLinCleverToolTipIcon
    Friend WithEvents SelectFirstSheet As CheckBox
    Friend WithEvents PrepareButtonToolTip As LorviLin.Engine.Tools.UI.CustomControls.LorviLinToolTip
    Friend WithEvents ZoomComboBox As ComboBox
    Friend WithEvents RemoveWatchesToolTipIcon As LorviLin.Engine.Tools.UI.CustomControls.LorviLinCleverToolTipIcon
    Friend WithEvents RemoveWatches As CheckBox
    Friend WithEvents SelectFirstCellToolTipIcon As LorviLin.Engine.Tools.UI.CustomControls.LorviLinCleverToolTipIcon
    Friend WithEvents TableLayoutPanel1 As TableLayoutPanel
    Friend WithEvents TableLayoutPanel3 As TableLayoutPanel
    Friend WithEvents RemoveAutocolorToolTipIcon As LorviLin.Engine.Tools.UI.CustomControls.LorviLinCleverToolTipIcon
    Friend WithEvents RemoveAutocolor As CheckBox
    Friend WithEvents DeleteNamesToolTipIcon As LorviLin.Engine.Tools.UI.CustomControls.LorviLinCleverToolTipIcon
    Friend WithEvents DeleteHiddenToolTipIcon As LorviLin.Engine.Tools.UI.CustomControls.LorviLinCleverToolTipIcon
    Friend WithEvents RemoveLinks As CheckBox
    Friend WithEvents RemoveLinksToolTipIcon As LorviLin.Engine.Tools.UI.CustomControls.LorviLinCleverToolTipIcon
    Friend WithEvents DeleteHidden As CheckBox
    Friend WithEvents DeleteNames As CheckBox
    Friend WithEvents PrepareTextBox As TextBox
End Class
End Namespace
