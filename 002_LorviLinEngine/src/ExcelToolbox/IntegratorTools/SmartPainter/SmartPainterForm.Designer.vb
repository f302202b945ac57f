Namespace ExcelToolbox.IntegratorTools.SmartPainter
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
<Global.System.Reflection.Obfuscation(Exclude:=True, Feature:="default", ApplyToMembers:=False)>
Partial Class SmartPainterForm
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(SmartPainterForm))
        Me.CheckBoxWidth = New System.Windows.Forms.CheckBox()
        Me.CheckBoxHeight = New System.Windows.Forms.CheckBox()
        Me.LabelInfo = New System.Windows.Forms.Label()
        Me.CheckBoxFont = New System.Windows.Forms.CheckBox()
        Me.CheckBoxFontSize = New System.Windows.Forms.CheckBox()
        Me.CheckBoxFontColor = New System.Windows.Forms.CheckBox()
        Me.CheckBoxBorder = New System.Windows.Forms.CheckBox()
        Me.CheckBoxNumberFormat = New System.Windows.Forms.CheckBox()
        Me.CheckBoxIndent = New System.Windows.Forms.CheckBox()
        Me.CheckBoxBackgroundColor = New System.Windows.Forms.CheckBox()
        Me.ApplyButton = New System.Windows.Forms.Button()
        Me.SuspendLayout
        '
        'CheckBoxWidth
        '
        resources.ApplyResources(Me.CheckBoxWidth, "CheckBoxWidth")
        Me.CheckBoxWidth.Name = "CheckBoxWidth"
        Me.CheckBoxWidth.UseVisualStyleBackColor = true
        '
        'CheckBoxHeight
        '
        resources.ApplyResources(Me.CheckBoxHeight, "CheckBoxHeight")
        Me.CheckBoxHeight.Name = "CheckBoxHeight"
        Me.CheckBoxHeight.UseVisualStyleBackColor = true
        '
        'LabelInfo
        '
        resources.ApplyResources(Me.LabelInfo, "LabelInfo")
        Me.LabelInfo.Name = "LabelInfo"
        '
        'CheckBoxFont
        '
        resources.ApplyResources(Me.CheckBoxFont, "CheckBoxFont")
        Me.CheckBoxFont.Name = "CheckBoxFont"
        Me.CheckBoxFont.UseVisualStyleBackColor = true
        '
        'CheckBoxFontSize
        '
        resources.ApplyResources(Me.CheckBoxFontSize, "CheckBoxFontSize")
        Me.CheckBoxFontSize.Name = "CheckBoxFontSize"
        Me.CheckBoxFontSize.UseVisualStyleBackColor = true
        '
        'CheckBoxFontColor
        '
        resources.ApplyResources(Me.CheckBoxFontColor, "CheckBoxFontColor")
        Me.CheckBoxFontColor.Name = "CheckBoxFontColor"
        Me.CheckBoxFontColor.UseVisualStyleBackColor = true
        '
        'CheckBoxBorder
        '
        resources.ApplyResources(Me.CheckBoxBorder, "CheckBoxBorder")
        Me.CheckBoxBorder.Name = "CheckBoxBorder"
        Me.CheckBoxBorder.UseVisualStyleBackColor = true
        '
        'CheckBoxNumberFormat
        '
        resources.ApplyResources(Me.CheckBoxNumberFormat, "CheckBoxNumberFormat")
        Me.CheckBoxNumberFormat.Name = "CheckBoxNumberFormat"
        Me.CheckBoxNumberFormat.UseVisualStyleBackColor = true
        '
        'CheckBoxIndent
        '
        resources.ApplyResources(Me.CheckBoxIndent, "CheckBoxIndent")
        Me.CheckBoxIndent.Name = "CheckBoxIndent"
        Me.CheckBoxIndent.UseVisualStyleBackColor = true
        '
        'CheckBoxBackgroundColor
        '
        resources.ApplyResources(Me.CheckBoxBackgroundColor, "CheckBoxBackgroundColor")
        Me.CheckBoxBackgroundColor.Name = "CheckBoxBackgroundColor"
        Me.CheckBoxBackgroundColor.UseVisualStyleBackColor = true
        '
        'ApplyButton
        '
        resources.ApplyResources(Me.ApplyButton, "ApplyButton")
        Me.ApplyButton.Name = "ApplyButton"
        Me.ApplyButton.UseVisualStyleBackColor = true
        '
        'SmartPainterForm
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.BackColor = System.Drawing.Color.White
        resources.ApplyResources(Me, "$this")
        Me.Controls.Add(Me.ApplyButton)
        Me.Controls.Add(Me.CheckBoxBackgroundColor)
        Me.Controls.Add(Me.CheckBoxIndent)
        Me.Controls.Add(Me.CheckBoxNumberFormat)
        Me.Controls.Add(Me.CheckBoxBorder)
        Me.Controls.Add(Me.CheckBoxFontColor)
        Me.Controls.Add(Me.CheckBoxFontSize)
        Me.Controls.Add(Me.CheckBoxFont)
        Me.Controls.Add(Me.CheckBoxHeight)
        Me.Controls.Add(Me.CheckBoxWidth)
        Me.Controls.Add(Me.LabelInfo)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = Global.LorviLin.Common.CommonResources.GetLorviLinOfficeIcon()
        Me.KeyPreview = true
        Me.MaximizeBox = false
        Me.MinimizeBox = false
        Me.Name = "SmartPainterForm"
        Me.ResumeLayout(false)
        Me.PerformLayout

End Sub

    Friend WithEvents CheckBoxWidth As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBoxHeight As System.Windows.Forms.CheckBox
    Friend WithEvents LabelInfo As System.Windows.Forms.Label
    Friend WithEvents CheckBoxFont As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBoxFontSize As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBoxFontColor As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBoxBorder As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBoxNumberFormat As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBoxIndent As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBoxBackgroundColor As System.Windows.Forms.CheckBox
    Friend WithEvents ApplyButton As System.Windows.Forms.Button
End Class
End Namespace
