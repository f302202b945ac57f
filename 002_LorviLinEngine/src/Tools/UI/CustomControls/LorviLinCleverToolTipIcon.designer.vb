Namespace Tools.UI.CustomControls
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class LorviLinCleverToolTipIcon
    Inherits System.Windows.Forms.UserControl

    ''' <summary> 
    ''' Required designer variable.
    ''' </summary>
    Private components As System.ComponentModel.IContainer

    ''' <summary> 
    ''' Clean up any resources being used.
    ''' </summary>
    ''' <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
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

    ''' <summary> 
    ''' Required method for Designer support - do not modify 
    ''' the contents of this method with the code editor.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.ToolTipControl = New LorviLinToolTip(Me.components)
        Me.SuspendLayout()
        '
        'ToolTipControl
        '
        Me.ToolTipControl.BackColor = System.Drawing.Color.White
        Me.ToolTipControl.ToolTipTextColor = System.Drawing.Color.Black
        Me.ToolTipControl.ToolTipTitleColor = System.Drawing.Color.Black
        '
        'LorviLinCleverToolTipIcon
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
        Me.BackColor = System.Drawing.Color.Transparent
        Me.BackgroundImage = Global.LorviLin.Engine.My.Resources.Resources.information_icon
        Me.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.DoubleBuffered = True
        Me.Name = "LorviLinCleverToolTipIcon"
        Me.Size = New System.Drawing.Size(9, 9)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents ToolTipControl As LorviLinToolTip

End Class
End Namespace
