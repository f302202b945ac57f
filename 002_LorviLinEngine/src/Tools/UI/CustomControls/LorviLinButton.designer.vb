Namespace Tools.UI.CustomControls
Partial Class LorviLinButton

    '''<summary>
    '''Required method for Designer support - do not modify
    '''the contents of this method with the code editor.
    '''</summary>
    Private Sub InitializeComponent()
        Me.SuspendLayout()
        '
        'LorviLinButton
        '
        Me.ResumeLayout(False)
    End Sub

End Class
End Namespace
