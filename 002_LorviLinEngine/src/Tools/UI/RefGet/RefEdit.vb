' User control holding an address text box and a button that hands range picking to GetAddressForm
' while its parent form is hidden, then restores the parent in the same mode.
Imports LorviLin.Common.Extensions

Namespace Tools.UI.RefGet
Public Class RefEdit
    Dim _isParentFormModal As Boolean

    Private _refEditExcel As Microsoft.Office.Interop.Excel.Application
    ' PUB.PROPERTY Connection: [app.obj] Excel Application object to which the RefEdit should be connected 
    Public Property Connection As Microsoft.Office.Interop.Excel.Application
        Get
            Return _refEditExcel
        End Get
        Set(value As Microsoft.Office.Interop.Excel.Application)
            _refEditExcel = value
        End Set

    End Property


    Private Sub BtnStateClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnState.Click
        Dim frmTmp As New GetAddressForm(Me, _refEditExcel)
        frmTmp.Show()
        ' The modal state is recorded before hiding so that ShowParentForm can later reopen the
        ' parent as a dialog or just make it visible again.
        Me._isParentFormModal = Me.ParentForm.Modal
        Me.ParentForm.Visible = False
    End Sub

    Public Sub ShowParentForm()
        Me.txtAddress.Focus()
        If (Me._isParentFormModal) Then
            Me.ParentForm.ShowDialogForLorviLin()
        Else
            Me.ParentForm.Visible = True
        End If

    End Sub

End Class
End Namespace
