Namespace Tools.UI.RefGet
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class RefEditBasedOnInputBox
    Inherits System.Windows.Forms.UserControl

    'Form remplace la méthode Dispose pour nettoyer la liste des composants.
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
        Me.txtAddress = New System.Windows.Forms.TextBox()
        Me.btnState = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'txtAddress
        '
        Me.txtAddress.AcceptsReturn = True
        Me.txtAddress.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtAddress.BackColor = System.Drawing.SystemColors.Window
        Me.txtAddress.Location = New System.Drawing.Point(4, 4)
        Me.txtAddress.Margin = New System.Windows.Forms.Padding(0)
        Me.txtAddress.Name = "txtAddress"
        Me.txtAddress.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtAddress.Size = New System.Drawing.Size(181, 20)
        Me.txtAddress.TabIndex = 0
        '
        'btnState
        '
        Me.btnState.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnState.BackgroundImage = My.Resources.Resources.RefEdit0
        Me.btnState.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.btnState.Location = New System.Drawing.Point(189, 4)
        Me.btnState.MinimumSize = New System.Drawing.Size(17, 14)
        Me.btnState.Name = "btnState"
        Me.btnState.Size = New System.Drawing.Size(20, 20)
        Me.btnState.TabIndex = 1
        Me.btnState.Text = "..."
        Me.btnState.UseVisualStyleBackColor = True
        '
        'RefEdit
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.txtAddress)
        Me.Controls.Add(Me.btnState)
        Me.Name = "RefEdit"
        Me.Padding = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.Size = New System.Drawing.Size(216, 28)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents btnState As System.Windows.Forms.Button
    Friend WithEvents txtAddress As System.Windows.Forms.TextBox

End Class
End Namespace
