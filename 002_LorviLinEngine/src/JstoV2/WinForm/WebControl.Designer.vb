Namespace JstoV2.WinForm
<Global.System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Design", "CA1001")> _
Partial Class WebControl
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            'Removing handles to WebView to prevent handler leak
            RemoveHandler WebView.NavigationStarting, AddressOf Me.OnNavigationStarting
            RemoveHandler WebView.NavigationCompleted, AddressOf Me.OnNavigationCompleted
            _handlers.ForEach(Sub(handler) handler.Detach())
            If (disposing AndAlso Not (components Is Nothing)) Then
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
    Private Sub InitializeComponent()
        Me.WebView = New Microsoft.Web.WebView2.WinForms.WebView2()
        CType(Me.WebView, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'WebView
        '
        Me.WebView.BackColor = System.Drawing.Color.White
        Me.WebView.Dock = System.Windows.Forms.DockStyle.Fill
        Me.WebView.Location = New System.Drawing.Point(0, 0)
        Me.WebView.Name = "WebView"
        Me.WebView.Size = New System.Drawing.Size(150, 150)
        Me.WebView.TabIndex = 0
        Me.WebView.ZoomFactor = 1.0R
        Me.WebView.CreationProperties = New Microsoft.Web.WebView2.WinForms.CoreWebView2CreationProperties With {.UserDataFolder = Common.Config.FileSystem.EdgeDataPath}
        '
        'WebControl
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.White
        Me.Controls.Add(Me.WebView)
        CType(Me.WebView, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents WebView As Microsoft.Web.WebView2.WinForms.WebView2
End Class
End Namespace
