' Fills txtAddress with a range the user picks through ToolsExcel.GetSourceRangeFromUser, then
' tries to restore the Excel selection that existed before the prompt.
Imports LorviLin.Common.Language
Imports Jalbera.LorviLin.Excel.References
Imports LorviLin.Engine.Tools.Extensions

Namespace Tools.UI.RefGet
Public Class RefEditBasedOnInputBox

    Public Sub New()

        ' Cet appel est requis par le Concepteur Windows Form.
        InitializeComponent()

    End Sub


    Private Sub BtnStateClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnState.Click
        Dim initialSelection = Engine.Excel.Application.Selection
        Dim workingRange = ToolsExcel.GetSourceRangeFromUser()
        Me.Focus()
        ' A Nothing result leaves the text unchanged. Otherwise the address is made relative to
        ' the prior Range selection. When there was no such Range, it is a relative A1 address
        ' with its external workbook and sheet prefix.
        If workingRange IsNot Nothing Then
            If initialSelection IsNot Nothing AndAlso TypeOf initialSelection Is Microsoft.Office.Interop.Excel.Range Then
                txtAddress.Text = workingRange.AddressRelativeTo(CType(initialSelection, Microsoft.Office.Interop.Excel.Range), False, False)
            Else
                txtAddress.Text = workingRange.Address(False, False, Microsoft.Office.Interop.Excel.XlReferenceStyle.xlA1, True)
            End If
        Else
            Exit Sub
        End If

        Try
            ' When the prior selection was not a Range, the cast throws and the error is ignored,
            ' so focus still returns to the text box.
            CType(initialSelection, Microsoft.Office.Interop.Excel.Range).SaferSelect()
        Catch
        End Try
        
        txtAddress.Focus()
    End Sub

End Class
End Namespace
