Namespace ExcelToolbox.Modeling.Prepare
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class PrepareForm
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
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

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(PrepareForm))
        Me.LorviLinTabControl1 = New LorviLin.Engine.Tools.UI.CustomControls.LorviLinTabControl()
        Me.TabPagePrepare = New System.Windows.Forms.TabPage()
        Me.PrepareTab1 = New LorviLin.Engine.ExcelToolbox.Modeling.Prepare.PrepareTab()
        Me.LorviLinTabControl1.SuspendLayout()
        Me.TabPagePrepare.SuspendLayout()
        Me.SuspendLayout()
        '
        'LorviLinTabControl1
        '
        resources.ApplyResources(Me.LorviLinTabControl1, "LorviLinTabControl1")
        Me.LorviLinTabControl1.Controls.Add(Me.TabPagePrepare)
        Me.LorviLinTabControl1.DrawMode = System.Windows.Forms.TabDrawMode.OwnerDrawFixed
        Me.LorviLinTabControl1.ForeColor = System.Drawing.Color.FromArgb(CType(CType(68, Byte), Integer), CType(CType(68, Byte), Integer), CType(CType(68, Byte), Integer))
        Me.LorviLinTabControl1.LeftPanelTabSize = New System.Drawing.Size(32, 140)
        Me.LorviLinTabControl1.Multiline = True
        Me.LorviLinTabControl1.Name = "LorviLinTabControl1"
        Me.LorviLinTabControl1.SelectedIndex = 0
        Me.LorviLinTabControl1.SizeMode = System.Windows.Forms.TabSizeMode.Fixed
        '
        'TabPagePrepare
        '
        resources.ApplyResources(Me.TabPagePrepare, "TabPagePrepare")
        Me.TabPagePrepare.Controls.Add(Me.PrepareTab1)
        Me.TabPagePrepare.Name = "TabPagePrepare"
        Me.TabPagePrepare.UseVisualStyleBackColor = True
        '
        'PrepareTab1
        '
        resources.ApplyResources(Me.PrepareTab1, "PrepareTab1")
        Me.PrepareTab1.BackColor = System.Drawing.Color.White
        Me.PrepareTab1.Name = "PrepareTab1"
        '
        'PrepareForm
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.Controls.Add(Me.LorviLinTabControl1)
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "PrepareForm"
        Me.Icon = Global.LorviLin.Common.CommonResources.GetLorviLinOfficeIcon()
        Me.LorviLinTabControl1.ResumeLayout(False)
        Me.TabPagePrepare.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents LorviLinTabControl1 As LorviLin.Engine.Tools.UI.CustomControls.LorviLinTabControl
    Friend WithEvents TabPagePrepare As System.Windows.Forms.TabPage
    Friend WithEvents PrepareTab1 As LorviLin.Engine.ExcelToolbox.Modeling.Prepare.PrepareTab
End Class
End Namespace
