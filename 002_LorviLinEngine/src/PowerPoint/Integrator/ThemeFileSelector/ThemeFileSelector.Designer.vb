Namespace PowerPoint.Integrator.ThemeFileSelector
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ThemeFileSelector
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ThemeFileSelector))
        Me.bLaunch = New System.Windows.Forms.Button()
        Me.bClose = New System.Windows.Forms.Button()
        Me.tbFile = New System.Windows.Forms.TextBox()
        Me.tbFolder = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.rtbResults = New System.Windows.Forms.RichTextBox()
        Me.bChooseFile = New System.Windows.Forms.Button()
        Me.bChooseFolder = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'bLaunch
        '
        resources.ApplyResources(Me.bLaunch, "bLaunch")
        Me.bLaunch.Name = "bLaunch"
        Me.bLaunch.UseVisualStyleBackColor = True
        '
        'bClose
        '
        resources.ApplyResources(Me.bClose, "bClose")
        Me.bClose.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.bClose.Name = "bClose"
        Me.bClose.UseVisualStyleBackColor = True
        '
        'tbFile
        '
        resources.ApplyResources(Me.tbFile, "tbFile")
        Me.tbFile.Name = "tbFile"
        Me.tbFile.ReadOnly = True
        '
        'tbFolder
        '
        resources.ApplyResources(Me.tbFolder, "tbFolder")
        Me.tbFolder.Name = "tbFolder"
        Me.tbFolder.ReadOnly = True
        '
        'Label1
        '
        resources.ApplyResources(Me.Label1, "Label1")
        Me.Label1.Name = "Label1"
        '
        'Label2
        '
        resources.ApplyResources(Me.Label2, "Label2")
        Me.Label2.Name = "Label2"
        '
        'rtbResults
        '
        Me.rtbResults.AcceptsTab = True
        resources.ApplyResources(Me.rtbResults, "rtbResults")
        Me.rtbResults.Cursor = System.Windows.Forms.Cursors.Default
        Me.rtbResults.Name = "rtbResults"
        Me.rtbResults.ReadOnly = True
        '
        'bChooseFile
        '
        resources.ApplyResources(Me.bChooseFile, "bChooseFile")
        Me.bChooseFile.Name = "bChooseFile"
        Me.bChooseFile.UseVisualStyleBackColor = True
        '
        'bChooseFolder
        '
        resources.ApplyResources(Me.bChooseFolder, "bChooseFolder")
        Me.bChooseFolder.Name = "bChooseFolder"
        Me.bChooseFolder.UseVisualStyleBackColor = True
        '
        'ThemeFileSelector
        '
        Me.AcceptButton = Me.bLaunch
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.bClose
        Me.Controls.Add(Me.bChooseFolder)
        Me.Controls.Add(Me.bChooseFile)
        Me.Controls.Add(Me.rtbResults)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.tbFolder)
        Me.Controls.Add(Me.tbFile)
        Me.Controls.Add(Me.bClose)
        Me.Controls.Add(Me.bLaunch)
        Me.Icon = Global.LorviLin.Common.CommonResources.GetLorviLinOfficeIcon()
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "ThemeFileSelector"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents bLaunch As System.Windows.Forms.Button
    Friend WithEvents bClose As System.Windows.Forms.Button
    Friend WithEvents tbFile As System.Windows.Forms.TextBox
    Friend WithEvents tbFolder As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents rtbResults As System.Windows.Forms.RichTextBox
    Friend WithEvents bChooseFile As System.Windows.Forms.Button
    Friend WithEvents bChooseFolder As System.Windows.Forms.Button
End Class
End Namespace
