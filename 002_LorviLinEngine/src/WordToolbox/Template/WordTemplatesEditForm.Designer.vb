Namespace WordToolbox.Template
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
<System.Reflection.Obfuscation(Exclude:=True, Feature:="default", ApplyToMembers:=False)> _
Partial Class WordTemplatesEditForm
   Inherits System.Windows.Forms.Form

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
      Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(WordTemplatesEditForm))
      Me.LorviLinTabControl1 = New LorviLin.Engine.Tools.UI.CustomControls.LorviLinTabControl()
      Me.TabPage1 = New System.Windows.Forms.TabPage()
      Me.LorviLinGroupBox1 = New LorviLin.Engine.Tools.UI.CustomControls.LorviLinGroupBox()
      Me.ButtonAdd = New System.Windows.Forms.Button()
      Me.LabelAdd = New System.Windows.Forms.Label()
      Me.LorviLinGroupBox2 = New LorviLin.Engine.Tools.UI.CustomControls.LorviLinGroupBox()
      Me.ButtonReplace = New System.Windows.Forms.Button()
      Me.ButtonEdit = New System.Windows.Forms.Button()
      Me.PictureBoxPreview = New System.Windows.Forms.PictureBox()
      Me.ButtonRename = New System.Windows.Forms.Button()
      Me.ButtonDelete = New System.Windows.Forms.Button()
      Me.ListViewTemplate = New System.Windows.Forms.ListView()
      Me.ColumnHeader1 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
      Me.ColumnHeader2 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
      Me.LorviLinTabControl1.SuspendLayout()
      Me.TabPage1.SuspendLayout()
      Me.LorviLinGroupBox1.SuspendLayout()
      Me.LorviLinGroupBox2.SuspendLayout()
      CType(Me.PictureBoxPreview, System.ComponentModel.ISupportInitialize).BeginInit()
      Me.SuspendLayout()
      Me.Icon = LorviLin.Common.CommonResources.GetLorviLinOfficeIcon()
      '
      'LorviLinTabControl1
      '
      resources.ApplyResources(Me.LorviLinTabControl1, "LorviLinTabControl1")
      Me.LorviLinTabControl1.Controls.Add(Me.TabPage1)
      Me.LorviLinTabControl1.DrawMode = System.Windows.Forms.TabDrawMode.OwnerDrawFixed
      Me.LorviLinTabControl1.ForeColor = System.Drawing.Color.FromArgb(CType(CType(68, Byte), Integer), CType(CType(68, Byte), Integer), CType(CType(68, Byte), Integer))
      Me.LorviLinTabControl1.LeftPanelTabSize = New System.Drawing.Size(32, 140)
      Me.LorviLinTabControl1.Multiline = True
      Me.LorviLinTabControl1.Name = "LorviLinTabControl1"
      Me.LorviLinTabControl1.SelectedIndex = 0
      Me.LorviLinTabControl1.SizeMode = System.Windows.Forms.TabSizeMode.Fixed
      '
      'TabPage1
      '
      resources.ApplyResources(Me.TabPage1, "TabPage1")
      Me.TabPage1.Controls.Add(Me.LorviLinGroupBox1)
      Me.TabPage1.Controls.Add(Me.LorviLinGroupBox2)
      Me.TabPage1.Name = "TabPage1"
      Me.TabPage1.UseVisualStyleBackColor = True
      '
      'LorviLinGroupBox1
      '
      resources.ApplyResources(Me.LorviLinGroupBox1, "LorviLinGroupBox1")
      Me.LorviLinGroupBox1.Controls.Add(Me.ButtonAdd)
      Me.LorviLinGroupBox1.Controls.Add(Me.LabelAdd)
      Me.LorviLinGroupBox1.Name = "LorviLinGroupBox1"
      Me.LorviLinGroupBox1.TabStop = False
      '
      'ButtonAdd
      '
      resources.ApplyResources(Me.ButtonAdd, "ButtonAdd")
      Me.ButtonAdd.Name = "ButtonAdd"
      Me.ButtonAdd.UseVisualStyleBackColor = True
      '
      'LabelAdd
      '
      resources.ApplyResources(Me.LabelAdd, "LabelAdd")
      Me.LabelAdd.Name = "LabelAdd"
      '
      'LorviLinGroupBox2
      '
      resources.ApplyResources(Me.LorviLinGroupBox2, "LorviLinGroupBox2")
      Me.LorviLinGroupBox2.Controls.Add(Me.ButtonReplace)
      Me.LorviLinGroupBox2.Controls.Add(Me.ButtonEdit)
      Me.LorviLinGroupBox2.Controls.Add(Me.PictureBoxPreview)
      Me.LorviLinGroupBox2.Controls.Add(Me.ButtonRename)
      Me.LorviLinGroupBox2.Controls.Add(Me.ButtonDelete)
      Me.LorviLinGroupBox2.Controls.Add(Me.ListViewTemplate)
      Me.LorviLinGroupBox2.Name = "LorviLinGroupBox2"
      Me.LorviLinGroupBox2.TabStop = False
      '
      'ButtonReplace
      '
      resources.ApplyResources(Me.ButtonReplace, "ButtonReplace")
      Me.ButtonReplace.Name = "ButtonReplace"
      Me.ButtonReplace.UseVisualStyleBackColor = True
      '
      'ButtonEdit
      '
      resources.ApplyResources(Me.ButtonEdit, "ButtonEdit")
      Me.ButtonEdit.Name = "ButtonEdit"
      Me.ButtonEdit.UseVisualStyleBackColor = True
      '
      'PictureBoxPreview
      '
      resources.ApplyResources(Me.PictureBoxPreview, "PictureBoxPreview")
      Me.PictureBoxPreview.BackColor = System.Drawing.Color.White
      Me.PictureBoxPreview.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
      Me.PictureBoxPreview.Name = "PictureBoxPreview"
      Me.PictureBoxPreview.TabStop = False
      '
      'ButtonRename
      '
      resources.ApplyResources(Me.ButtonRename, "ButtonRename")
      Me.ButtonRename.Name = "ButtonRename"
      Me.ButtonRename.UseVisualStyleBackColor = True
      '
      'ButtonDelete
      '
      resources.ApplyResources(Me.ButtonDelete, "ButtonDelete")
      Me.ButtonDelete.Name = "ButtonDelete"
      Me.ButtonDelete.UseVisualStyleBackColor = True
      '
      'ListViewTemplate
      '
      resources.ApplyResources(Me.ListViewTemplate, "ListViewTemplate")
      Me.ListViewTemplate.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader1, Me.ColumnHeader2})
      Me.ListViewTemplate.FullRowSelect = True
      Me.ListViewTemplate.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable
      Me.ListViewTemplate.HideSelection = False
      Me.ListViewTemplate.MultiSelect = False
      Me.ListViewTemplate.Name = "ListViewTemplate"
      Me.ListViewTemplate.UseCompatibleStateImageBehavior = False
      Me.ListViewTemplate.View = System.Windows.Forms.View.Details
      '
      'ColumnHeader1
      '
      resources.ApplyResources(Me.ColumnHeader1, "ColumnHeader1")
      '
      'ColumnHeader2
      '
      resources.ApplyResources(Me.ColumnHeader2, "ColumnHeader2")
      '
      'WordTemplatesEditForm
      '
      Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
      resources.ApplyResources(Me, "$this")
      Me.Controls.Add(Me.LorviLinTabControl1)
      Me.Icon = LorviLin.Common.CommonResources.GetLorviLinOfficeIcon()
      Me.KeyPreview = True
      Me.MaximizeBox = False
      Me.MinimizeBox = False
      Me.Name = "WordTemplatesEditForm"
      Me.LorviLinTabControl1.ResumeLayout(False)
      Me.TabPage1.ResumeLayout(False)
      Me.LorviLinGroupBox1.ResumeLayout(False)
      Me.LorviLinGroupBox1.PerformLayout()
      Me.LorviLinGroupBox2.ResumeLayout(False)
      CType(Me.PictureBoxPreview, System.ComponentModel.ISupportInitialize).EndInit()
      Me.ResumeLayout(False)

   End Sub

   Friend WithEvents LorviLinTabControl1 As Tools.UI.CustomControls.LorviLinTabControl
   Friend WithEvents TabPage1 As System.Windows.Forms.TabPage
   Friend WithEvents LorviLinGroupBox1 As Tools.UI.CustomControls.LorviLinGroupBox
   Friend WithEvents LabelAdd As System.Windows.Forms.Label
   Friend WithEvents ButtonAdd As System.Windows.Forms.Button
   Friend WithEvents LorviLinGroupBox2 As Tools.UI.CustomControls.LorviLinGroupBox
   Friend WithEvents PictureBoxPreview As System.Windows.Forms.PictureBox
   Friend WithEvents ButtonRename As System.Windows.Forms.Button
   Friend WithEvents ButtonDelete As System.Windows.Forms.Button
   Friend WithEvents ListViewTemplate As System.Windows.Forms.ListView
   Friend WithEvents ColumnHeader1 As System.Windows.Forms.ColumnHeader
   Friend WithEvents ColumnHeader2 As System.Windows.Forms.ColumnHeader
   Friend WithEvents ButtonEdit As Windows.Forms.Button
   Friend WithEvents ButtonReplace As Windows.Forms.Button
End Class
End Namespace
