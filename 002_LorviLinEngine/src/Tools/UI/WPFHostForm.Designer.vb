Namespace Tools.UI
Partial Class WPFHostForm
    Inherits System.Windows.Forms.UserControl

    Public WPFHost As System.Windows.Forms.Integration.ElementHost

    Private components As System.ComponentModel.IContainer

    'Required by the Windows Form designer
    Private Sub InitializeComponent()
        Me.WPFHost = New System.Windows.Forms.Integration.ElementHost()
        Me.SuspendLayout()
        '
        'ElementHost1
        '
        Me.WPFHost.BackColor = System.Drawing.Color.White
        Me.WPFHost.BackColorTransparent = True
        Me.WPFHost.Dock = System.Windows.Forms.DockStyle.Fill
        Me.WPFHost.Location = New System.Drawing.Point(0, 0)
        Me.WPFHost.Name = "ElementHost1"
        Me.WPFHost.Size = New System.Drawing.Size(150, 150)
        Me.WPFHost.TabIndex = 0
        Me.WPFHost.Text = "ElementHost1"
        '
        'WPFHostForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.White
        Me.Controls.Add(Me.WPFHost)
        Me.ResumeLayout(False)

    End Sub

    Protected Overrides Sub Dispose(disposing As Boolean)
        Try
            If disposing AndAlso (components IsNot Nothing) Then
                components.Dispose()
            End If

            If disposing Then
                WPFHost.Dispose()

                ForceWpfHostChildToNothing()

            End If
        Finally
            MyBase.Dispose(disposing)
        End Try

    End Sub

End Class
End Namespace
