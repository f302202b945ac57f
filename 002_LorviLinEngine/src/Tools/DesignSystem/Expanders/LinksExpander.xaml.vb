' Shows a fixed message box when the sample hyperlink is clicked.
Imports LorviLin.Common

Namespace Tools.DesignSystem.Expanders
Partial Public Class LinksExpander
    Private Sub NotifyHyperlinkClick(sender As Object, e As EventArgs)
        UserDialog.ShowMsgBox("User clicked on hyperlink")
    End Sub
End Class
End Namespace
