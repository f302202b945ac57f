' Dialog that collects two RGB colours (the one to replace and its replacement) from six text
' boxes, and whether to apply the change to the active document or to every document in the
' folder. The Load handler wires the focus and click handlers. Either button parses the boxes,
' sets the public fields and closes the dialog with OK. Callers should read the fields only after
' an OK result.
Imports System.ComponentModel
Imports System.Threading
Imports LorviLin.Common
Imports LorviLin.Common.Logging
Imports LorviLin.Engine.Tools.UI.CustomControls

Namespace Tools.Integrator
Public Class ColorReplacerForm
    Sub New()

        ' This call is required by the designer.
        Dim originalCulture = System.Threading.Thread.CurrentThread.CurrentUICulture
        ' Switches the UI culture only while the designer controls are built, so their resources
        ' load in the LangManager language, then restores the thread's culture.
        System.Threading.Thread.CurrentThread.CurrentUICulture = Language.LangManager.LorviLinUICulture
        InitializeComponent()
        System.Threading.Thread.CurrentThread.CurrentUICulture = originalCulture
        ' Add any initialization after the InitializeComponent() call.

    End Sub

    Public ApplyTo As ApplyToOptions
    Public ColorToReplace As System.Drawing.Color
    Public NewColor As System.Drawing.Color

    Private Sub AssignColors(sender As Object, e As System.EventArgs)

        Try

            ' Alpha is fixed at 0. Non-numeric text makes Convert throw, and a value outside
            ' 0..255 makes FromArgb throw (for example "256"). Either error reaches the Catch, so
            ' the dialog stays open without OK.
            Me.ColorToReplace = System.Drawing.Color.FromArgb(0, Convert.ToInt32(Me.txt_red.Text), Convert.ToInt32(Me.txt_green.Text), Convert.ToInt32(Me.txt_blue.Text))
            Me.NewColor = System.Drawing.Color.FromArgb(0, Convert.ToInt32(Me.txt_red2.Text), Convert.ToInt32(Me.txt_green2.Text), Convert.ToInt32(Me.txt_blue2.Text))

            Me.DialogResult = System.Windows.Forms.DialogResult.OK
            ' Only the folder button selects AllDocumentsInFolder. Any other sender means
            ' ActiveDocument.
            If sender Is Me.bReplaceInfolder Then Me.ApplyTo = ApplyToOptions.AllDocumentsInFolder Else Me.ApplyTo = ApplyToOptions.ActiveDocument
            Me.Close()

        Catch ex As System.Exception
            Log.Error(String.Format("{0} {1}", NameOf(ColorReplacerForm), NameOf(AssignColors)), ex)
            UserDialog.ShowMsgBox("Please enter integers between 0 and 255 in every box", MsgBoxStyle.Critical + MsgBoxStyle.Question + MsgBoxStyle.MsgBoxSetForeground, Language.Messages.Instance.Common.TitleError)
        End Try

    End Sub

    Private Sub ColorReplacerForm_Load(sender As Object, e As System.EventArgs) Handles MyBase.Load

        AddHandler Me.txt_red.Enter, AddressOf PreSelectAllText
        AddHandler Me.txt_red2.Enter, AddressOf PreSelectAllText
        AddHandler Me.txt_blue.Enter, AddressOf PreSelectAllText
        AddHandler Me.txt_blue2.Enter, AddressOf PreSelectAllText
        AddHandler Me.txt_green.Enter, AddressOf PreSelectAllText
        AddHandler Me.txt_green2.Enter, AddressOf PreSelectAllText

        AddHandler Me.bReplaceInfolder.Click, AddressOf AssignColors
        AddHandler Me.bReplaceInCurrentFile.Click, AddressOf AssignColors

    End Sub

    ''' <summary>
    ''' Selecting all text on Enter lets a typed value replace the old one.
    ''' </summary>
    Private Shared Sub PreSelectAllText(sender As Object, e As System.EventArgs)
        CType(sender, TextBoxWithDefaultText).SelectAll()
    End Sub

    Enum ApplyToOptions
        ActiveDocument
        AllDocumentsInFolder
    End Enum

End Class
End Namespace
