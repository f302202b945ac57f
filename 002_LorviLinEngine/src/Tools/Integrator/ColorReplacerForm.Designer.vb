Namespace Tools.Integrator
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ColorReplacerForm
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
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ColorReplacerForm))
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.bReplaceInCurrentFile = New System.Windows.Forms.Button()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.bReplaceInfolder = New System.Windows.Forms.Button()
        Me.txt_blue2 = New LorviLin.Engine.Tools.UI.CustomControls.TextBoxWithDefaultText(Me.components)
        Me.txt_green2 = New LorviLin.Engine.Tools.UI.CustomControls.TextBoxWithDefaultText(Me.components)
        Me.txt_red2 = New LorviLin.Engine.Tools.UI.CustomControls.TextBoxWithDefaultText(Me.components)
        Me.txt_blue = New LorviLin.Engine.Tools.UI.CustomControls.TextBoxWithDefaultText(Me.components)
        Me.txt_green = New LorviLin.Engine.Tools.UI.CustomControls.TextBoxWithDefaultText(Me.components)
        Me.txt_red = New LorviLin.Engine.Tools.UI.CustomControls.TextBoxWithDefaultText(Me.components)
        Me.SuspendLayout()
        '
        'Label2
        '
        resources.ApplyResources(Me.Label2, "Label2")
        Me.Label2.Name = "Label2"
        '
        'Label1
        '
        resources.ApplyResources(Me.Label1, "Label1")
        Me.Label1.Name = "Label1"
        '
        'Label3
        '
        resources.ApplyResources(Me.Label3, "Label3")
        Me.Label3.Name = "Label3"
        '
        'Label4
        '
        resources.ApplyResources(Me.Label4, "Label4")
        Me.Label4.Name = "Label4"
        '
        'Label5
        '
        resources.ApplyResources(Me.Label5, "Label5")
        Me.Label5.Name = "Label5"
        '
        'Label6
        '
        resources.ApplyResources(Me.Label6, "Label6")
        Me.Label6.Name = "Label6"
        '
        'Label7
        '
        resources.ApplyResources(Me.Label7, "Label7")
        Me.Label7.Name = "Label7"
        '
        'Label8
        '
        resources.ApplyResources(Me.Label8, "Label8")
        Me.Label8.Name = "Label8"
        '
        'bReplaceInCurrentFile
        '
        resources.ApplyResources(Me.bReplaceInCurrentFile, "bReplaceInCurrentFile")
        Me.bReplaceInCurrentFile.Name = "bReplaceInCurrentFile"
        Me.bReplaceInCurrentFile.UseVisualStyleBackColor = True
        '
        'Label9
        '
        resources.ApplyResources(Me.Label9, "Label9")
        Me.Label9.Name = "Label9"
        '
        'bReplaceInfolder
        '
        resources.ApplyResources(Me.bReplaceInfolder, "bReplaceInfolder")
        Me.bReplaceInfolder.Name = "bReplaceInfolder"
        Me.bReplaceInfolder.UseVisualStyleBackColor = True
        '
        'txt_blue2
        '
        resources.ApplyResources(Me.txt_blue2, "txt_blue2")
        Me.txt_blue2.Name = "txt_blue2"
        '
        'txt_green2
        '
        resources.ApplyResources(Me.txt_green2, "txt_green2")
        Me.txt_green2.Name = "txt_green2"
        '
        'txt_red2
        '
        resources.ApplyResources(Me.txt_red2, "txt_red2")
        Me.txt_red2.Name = "txt_red2"
        '
        'txt_blue
        '
        resources.ApplyResources(Me.txt_blue, "txt_blue")
        Me.txt_blue.Name = "txt_blue"
        '
        'txt_green
        '
        resources.ApplyResources(Me.txt_green, "txt_green")
        Me.txt_green.Name = "txt_green"
        '
        'txt_red
        '
        resources.ApplyResources(Me.txt_red, "txt_red")
        Me.txt_red.Name = "txt_red"
        '
        'ColorReplacerForm
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.bReplaceInfolder)
        Me.Controls.Add(Me.Label9)
        Me.Controls.Add(Me.bReplaceInCurrentFile)
        Me.Controls.Add(Me.Label8)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.txt_blue2)
        Me.Controls.Add(Me.txt_green2)
        Me.Controls.Add(Me.txt_red2)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.txt_blue)
        Me.Controls.Add(Me.txt_green)
        Me.Controls.Add(Me.txt_red)
        Me.Icon = Global.LorviLin.Common.CommonResources.GetLorviLinOfficeIcon()
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "ColorReplacerForm"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents txt_red As LorviLin.Engine.Tools.UI.CustomControls.TextBoxWithDefaultText
    Friend WithEvents txt_green As LorviLin.Engine.Tools.UI.CustomControls.TextBoxWithDefaultText
    Friend WithEvents txt_blue As LorviLin.Engine.Tools.UI.CustomControls.TextBoxWithDefaultText
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents txt_blue2 As LorviLin.Engine.Tools.UI.CustomControls.TextBoxWithDefaultText
    Friend WithEvents txt_green2 As LorviLin.Engine.Tools.UI.CustomControls.TextBoxWithDefaultText
    Friend WithEvents txt_red2 As LorviLin.Engine.Tools.UI.CustomControls.TextBoxWithDefaultText
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents bReplaceInCurrentFile As System.Windows.Forms.Button
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents bReplaceInfolder As System.Windows.Forms.Button
End Class
End Namespace
