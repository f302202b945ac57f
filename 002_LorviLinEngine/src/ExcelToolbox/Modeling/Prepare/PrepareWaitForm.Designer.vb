Namespace ExcelToolbox.Modeling.Prepare
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
<Global.System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Naming", "CA1726")>
Partial Class PrepareWaitForm
    Inherits System.Windows.Forms.Form

    'Form remplace la méthode Dispose pour nettoyer la liste des composants.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(disposing As Boolean)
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
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(PrepareWaitForm))
        Me.labelTitle = New System.Windows.Forms.Label()
        Me.PrepareActionsTableLayout = New System.Windows.Forms.TableLayoutPanel()
        Me.LogoLorviLin = New System.Windows.Forms.PictureBox()
        Me.PrepareProgressBar = New System.Windows.Forms.ProgressBar()
        Me.WhiteRectangle = New System.Windows.Forms.PictureBox()
        Me.OkCancelButton = New LorviLin.Engine.Tools.UI.CustomControls.LorviLinButton()
        CType(Me.LogoLorviLin, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.WhiteRectangle, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'labelTitle
        '
        resources.ApplyResources(Me.labelTitle, "labelTitle")
        Me.labelTitle.Name = "labelTitle"
        '
        'PrepareActionsTableLayout
        '
        resources.ApplyResources(Me.PrepareActionsTableLayout, "PrepareActionsTableLayout")
        Me.PrepareActionsTableLayout.BackColor = System.Drawing.Color.White
        Me.PrepareActionsTableLayout.GrowStyle = System.Windows.Forms.TableLayoutPanelGrowStyle.FixedSize
        Me.PrepareActionsTableLayout.Name = "PrepareActionsTableLayout"
        '
        'LogoLorviLin
        '
        Me.LogoLorviLin.BackColor = System.Drawing.Color.White
        Me.LogoLorviLin.Image = My.Resources.Resources.LorviLinLogo
        resources.ApplyResources(Me.LogoLorviLin, "LogoLorviLin")
        Me.LogoLorviLin.Name = "LogoLorviLin"
        Me.LogoLorviLin.TabStop = False
        '
        'PrepareProgressBar
        '
        resources.ApplyResources(Me.PrepareProgressBar, "PrepareProgressBar")
        Me.PrepareProgressBar.Maximum = 500
        Me.PrepareProgressBar.Name = "PrepareProgressBar"
        Me.PrepareProgressBar.Step = 1
        Me.PrepareProgressBar.Style = System.Windows.Forms.ProgressBarStyle.Continuous
        '
        'WhiteRectangle
        '
        Me.WhiteRectangle.BackColor = System.Drawing.Color.White
        resources.ApplyResources(Me.WhiteRectangle, "WhiteRectangle")
        Me.WhiteRectangle.Name = "WhiteRectangle"
        Me.WhiteRectangle.TabStop = False
        '
        'OkCancelButton
        '
        resources.ApplyResources(Me.OkCancelButton, "OkCancelButton")
        Me.OkCancelButton.Name = "OkCancelButton"
        Me.OkCancelButton.UseVisualStyleBackColor = True
        '
        'PrepareWaitForm
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.WhiteSmoke
        Me.Controls.Add(Me.LogoLorviLin)
        Me.Controls.Add(Me.OkCancelButton)
        Me.Controls.Add(Me.PrepareActionsTableLayout)
        Me.Controls.Add(Me.labelTitle)
        Me.Controls.Add(Me.PrepareProgressBar)
        Me.Controls.Add(Me.WhiteRectangle)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Icon = Common.CommonResources.GetLorviLinOfficeIcon()
        Me.Name = "PrepareWaitForm"
        CType(Me.LogoLorviLin, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.WhiteRectangle, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents labelTitle As Label
    Friend WithEvents PrepareActionsTableLayout As TableLayoutPanel
    Friend WithEvents OkCancelButton As LorviLin.Engine.Tools.UI.CustomControls.LorviLinButton
    Friend WithEvents LogoLorviLin As PictureBox
    Friend WithEvents PrepareProgressBar As ProgressBar
    Friend WithEvents WhiteRectangle As PictureBox
End Class
End Namespace
