' Asks the user for one line of text, prefilled with a default, and reports the outcome through
' the TextValue and DialogResult fields. OK copies the box text before closing. Cancel closes
' without touching TextValue, so it stays Nothing.
Imports System.Threading
Imports LorviLin.Common
Imports LorviLin.Common.Language
Imports LorviLin.Common.Extensions

Namespace Tools.UI
<System.Reflection.Obfuscation(Exclude:=True, ApplyToMembers:=False)>
Friend Class NameInputForm

    Public Sub New(Optional windowName As String = "LorviLin", Optional defaultText As String = "")

        ' Cette méthode est requise par le Concepteur Windows Form.
        ' Load the right translations
        Dim currentCulture = Thread.CurrentThread.CurrentUICulture
        ' The engine's UI culture is set only around InitializeComponent so designer texts load in
        ' that language, then the caller's culture is restored.
        Thread.CurrentThread.CurrentUICulture = LangManager.LorviLinUICulture
        ' Initialisez les composants dans InitializeComponent() après afficher l'appel.
        InitializeComponent()
        Thread.CurrentThread.CurrentUICulture = currentCulture
        Me.Text = windowName

        DialogResult = Windows.Forms.DialogResult.None
        Me.TextBoxName.Text = defaultText

        'Initialize Text
        LabelName.Text = Messages.Instance.Common.UI.NameLabel

    End Sub

    Friend TextValue As String = Nothing
    ''' <summary>
    ''' Callers read this after the form closes. It stays None if the window is closed without
    ''' either button.
    ''' </summary>
    Friend DialogResult As DialogResult = Windows.Forms.DialogResult.None

    Protected Overrides Sub OnShown(ByVal e As System.EventArgs)
        MyBase.OnShown(e)
        Me.TextBoxName.Focus()
    End Sub


    Private Sub ButtonOK_Click(sender As Object, e As EventArgs) Handles ButtonOK.Click
        TextValue = TextBoxName.Text
        DialogResult = Windows.Forms.DialogResult.OK
        Close()
    End Sub

    Private Sub ButtonCancel_Click(sender As Object, e As EventArgs) Handles ButtonCancel.Click
        DialogResult = Windows.Forms.DialogResult.Cancel
        Close()
    End Sub

    Private Sub Form_KeyPress(sender As Object, e As System.Windows.Forms.KeyPressEventArgs) Handles Me.KeyPress
        If (e.KeyChar = Chr(Keys.Escape)) Then
            ' PerformClick routes Escape and Enter through the same button handlers, so the field
            ' updates stay in one place.
            ButtonCancel.PerformClick()
        ElseIf (e.KeyChar = Chr(Keys.Enter)) Then
            ButtonOK.PerformClick()
        End If
    End Sub
End Class
End Namespace
