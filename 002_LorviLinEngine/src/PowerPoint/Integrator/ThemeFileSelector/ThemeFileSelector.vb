' Lets the user pick a folder and a theme file, then runs
' OpenXmlTheme.ReplaceThemeInAllOfficeDocuments on both paths and shows the text it returns in the
' results box.
Imports LorviLin.Common.Extensions

Namespace PowerPoint.Integrator.ThemeFileSelector
Public Class ThemeFileSelector

    Private Sub bChooseFolder_Click(sender As System.Object, e As System.EventArgs) Handles bChooseFolder.Click
        Dim FolderBrowserDialog1 As New FolderBrowserDialog
        ' The folder box changes only when the dialog returns OK, so cancelling keeps the earlier
        ' path.
        If FolderBrowserDialog1.ShowDialogForLorviLin() = Windows.Forms.DialogResult.OK Then
            tbFolder.Text = FolderBrowserDialog1.SelectedPath
        End If
        ' Disposed whatever the dialog returned, since each click creates a new dialog.
        FolderBrowserDialog1.Dispose()
    End Sub

    Private Sub bChooseFile_Click(sender As System.Object, e As System.EventArgs) Handles bChooseFile.Click
        Dim openFileDialog1 As OpenFileDialog = New OpenFileDialog()
        openFileDialog1.Title = "Choose theme file"
        openFileDialog1.InitialDirectory = "C:\"
        openFileDialog1.Filter = "Xml files (*.xml)|*.*"
        openFileDialog1.FilterIndex = 2
        openFileDialog1.RestoreDirectory = True
        ' As with the folder dialog, cancelling leaves the file box unchanged.
        If openFileDialog1.ShowDialogForLorviLin() = Windows.Forms.DialogResult.OK Then
            tbFile.Text = openFileDialog1.FileName
        End If
        openFileDialog1.Dispose()

    End Sub

    Private Sub bLaunch_Click(sender As System.Object, e As System.EventArgs) Handles bLaunch.Click
        ' Both text box values are passed as they stand, and the returned text replaces the
        ' results box's previous contents.
        rtbResults.Text = OpenXmlTheme.ReplaceThemeInAllOfficeDocuments(tbFolder.Text, tbFile.Text)
    End Sub

    Private Sub bClose_Click(sender As System.Object, e As System.EventArgs) Handles bClose.Click
        Me.Close()
    End Sub

End Class
End Namespace
