Imports System.ComponentModel
Imports LorviLin.Common

Namespace Tools.UI
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class WaitForm
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Dim resources As ComponentResourceManager = New ComponentResourceManager(GetType(WaitForm))
        Me.ProgressBar = New System.Windows.Forms.ProgressBar()
        Me.labelCurrentAction = New System.Windows.Forms.Label()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.labelTitle = New System.Windows.Forms.Label()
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
        Me.PictureBox1.Image = My.Resources.Resources.InstallPictureWhite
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
        'WaitForm
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.WhiteSmoke
        Me.Controls.Add(Me.ProgressBar)
        Me.Controls.Add(Me.labelTitle)
        Me.Controls.Add(Me.PictureBox1)
        Me.Controls.Add(Me.labelCurrentAction)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Icon = CommonResources.GetLorviLinOfficeIcon()
        Me.Name = "WaitForm"
        Me.UseWaitCursor = True
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents ProgressBar As System.Windows.Forms.ProgressBar
    Friend WithEvents labelCurrentAction As System.Windows.Forms.Label
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents labelTitle As System.Windows.Forms.Label

End Class
End Namespace
