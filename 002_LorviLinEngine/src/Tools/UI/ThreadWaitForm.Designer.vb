Namespace Tools.UI
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class ThreadWaitForm
    Inherits System.Windows.Forms.Form

    'Form remplace la méthode Dispose pour nettoyer la liste des composants.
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

    'Requise par le Concepteur Windows Form
    Private components As System.ComponentModel.IContainer

    'REMARQUE : la procédure suivante est requise par le Concepteur Windows Form
    'Elle peut être modifiée à l'aide du Concepteur Windows Form.  
    'Ne la modifiez pas à l'aide de l'éditeur de code.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ThreadWaitForm))
        Me.ProgressBar = New System.Windows.Forms.ProgressBar()
        Me.labelCurrentAction = New System.Windows.Forms.Label()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.labelTitle = New System.Windows.Forms.Label()
        Me.bCancel = New System.Windows.Forms.Button()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'ProgressBar
        '
        resources.ApplyResources(Me.ProgressBar, "ProgressBar")
        Me.ProgressBar.Name = "ProgressBar"
        Me.ProgressBar.Style = System.Windows.Forms.ProgressBarStyle.Marquee
        Me.ProgressBar.UseWaitCursor = True
        '
        'labelCurrentAction
        '
        resources.ApplyResources(Me.labelCurrentAction, "labelCurrentAction")
        Me.labelCurrentAction.Name = "labelCurrentAction"
        Me.labelCurrentAction.UseWaitCursor = True
        '
        'PictureBox1
        '
        Me.PictureBox1.Image = Global.LorviLin.Engine.My.Resources.Resources.InstallPictureWhite
        resources.ApplyResources(Me.PictureBox1, "PictureBox1")
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.TabStop = False
        Me.PictureBox1.UseWaitCursor = True
        '
        'labelTitle
        '
        resources.ApplyResources(Me.labelTitle, "labelTitle")
        Me.labelTitle.Name = "labelTitle"
        Me.labelTitle.UseWaitCursor = True
        '
        'bCancel
        '
        resources.ApplyResources(Me.bCancel, "bCancel")
        Me.bCancel.Image = Global.LorviLin.Engine.My.Resources.Resources.cancel
        Me.bCancel.Name = "bCancel"
        Me.bCancel.TabStop = False
        Me.bCancel.UseVisualStyleBackColor = True
        Me.bCancel.UseWaitCursor = True
        '
        'ThreadWaitForm
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.WhiteSmoke
        Me.Controls.Add(Me.bCancel)
        Me.Controls.Add(Me.ProgressBar)
        Me.Controls.Add(Me.labelTitle)
        Me.Controls.Add(Me.PictureBox1)
        Me.Controls.Add(Me.labelCurrentAction)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Icon = Global.LorviLin.Common.CommonResources.GetLorviLinOfficeIcon()
        Me.Name = "ThreadWaitForm"
        Me.UseWaitCursor = True
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents ProgressBar As System.Windows.Forms.ProgressBar
    Friend WithEvents labelCurrentAction As System.Windows.Forms.Label
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents labelTitle As System.Windows.Forms.Label
    Friend WithEvents bCancel As System.Windows.Forms.Button
End Class
End Namespace
