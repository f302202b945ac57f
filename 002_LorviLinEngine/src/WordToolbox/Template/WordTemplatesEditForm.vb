' A modal dialog that lists the stored Word templates with a page count and a thumbnail preview,
' and lets the user add the active document as a template, or delete, rename or replace the
' selected one, or, for integrators, edit it. One shared instance is built lazily by GetInstance
' and cleared on FormClosed; LaunchForm stores the two pane managers in shared fields, shows the
' dialog, disposes it and returns whatever callback the dialog left behind. Editing is not done
' while the dialog is open: the Edit button stores EditTemplateCallback and the selected template
' in shared fields and closes the form, so the caller runs the edit afterwards. Each action ends
' by rebuilding the list and recomputing which buttons are enabled from the selection and whether
' Word has an active document. Closing the form dispatches pending template and style change
' events, and the form paints its own border and resize grip.
Imports System.Drawing.Imaging
Imports System.Globalization
Imports System.Runtime.InteropServices
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Interop.Word
Imports Microsoft.Win32
Imports LorviLin.Common
Imports LorviLin.Common.Extensions
Imports LorviLin.Common.Language
Imports LorviLin.Common.Logging
Imports LorviLin.Common.Resources
Imports LorviLin.Engine.Tools
Imports LorviLin.Engine.Tools.Extensions
Imports LorviLin.Engine.Tools.Extensions.Word
Imports LorviLin.Engine.Tools.Licensing
Imports LorviLin.Engine.Tools.UI
Imports LorviLin.Engine.Tools.UI.Extensions
Imports LorviLin.Engine.Tools.UI.Interoperability
Imports LorviLin.Engine.Word.Template

Namespace WordToolbox.Template
Partial Public Class WordTemplatesEditForm

   ''' <summary>
   ''' Reset to Nothing at the start of each LaunchForm and set only by the Edit button, so a
   ''' non-Nothing return from LaunchForm means an edit was requested.
   ''' </summary>
   Private Shared callbackAction As Action
   ''' <summary>
   ''' Template read by EditTemplateCallback; it is set together with callbackAction, because the
   ''' callback runs after the form that held the selection is gone.
   ''' </summary>
   Private Shared callbackSelectedTemplate As WordTemplate
   Private Shared _instance As WordTemplatesEditForm

   ''' <summary>
   ''' Set by each LaunchForm call: the integrator manager is passed on when editing, and the user
   ''' manager is used to close the fill pane after a template is added.
   ''' </summary>
   Private Shared _autoDocIntegratorPaneManager As WordPanePerWindowWrapper(Of AutoFillIntegratorForm)
   Private Shared _autoDocUserPaneManager As WordPanePerWindowWrapper(Of AutoFillUserForm)

   Private Sub New()

      ' Cet appel est requis par le concepteur.

      ' Ajouter une initialisation quelconque après l'appel InitializeComponent().
      Dim CurrentUICulture As CultureInfo = Threading.Thread.CurrentThread.CurrentUICulture
      ' The culture is switched only around InitializeComponent so the designer resources load in
      ' the LorviLin UI language, then the thread's own culture is restored so the rest of the
      ' host keeps its language.
      Threading.Thread.CurrentThread.CurrentUICulture = LangManager.LorviLinUICulture
      InitializeComponent()
      Threading.Thread.CurrentThread.CurrentUICulture = CurrentUICulture

   End Sub

   ''' <summary>
   ''' Creates the form on first use and reuses it until CloseInstance clears the field.
   ''' </summary>
   Friend Shared Function GetInstance() As WordTemplatesEditForm
      If IsNothing(_instance) Then
         _instance = New WordTemplatesEditForm()
      End If
      Return _instance
   End Function

   ''' <summary>
   ''' Clearing the field matters because LaunchForm disposes the form after it closes; without
   ''' this, the next GetInstance would return a disposed form.
   ''' </summary>
   Private Shared Sub CloseInstance() Handles Me.FormClosed
      _instance = Nothing
   End Sub

   Friend Shared Function LaunchForm(ByVal autoDocIntegratorPaneManager As WordPanePerWindowWrapper(Of AutoFillIntegratorForm), ByVal autoDocUserPaneManager As WordPanePerWindowWrapper(Of AutoFillUserForm)) As Action
      _autoDocIntegratorPaneManager = autoDocIntegratorPaneManager
      _autoDocUserPaneManager = autoDocUserPaneManager

      callbackAction = Nothing
      Dim templatesForm As WordTemplatesEditForm = GetInstance()
      ' If the cached form is already showing, it is not shown again, and the Nothing just stored
      ' in callbackAction is returned.
      If Not templatesForm.Visible Then

         ' Blocks until the dialog closes; during that time the Edit button may fill
         ' callbackAction.
         templatesForm.ShowDialogForLorviLin()
         ' Dispose Form
         templatesForm.Dispose()
      End If
      ' Nothing unless Edit was pressed; otherwise the caller gets EditTemplateCallback to invoke
      ' once the dialog is gone.
      Return callbackAction
   End Function

   Private Sub AddRemoveTemplateForm_Load(sender As Object, e As EventArgs) Handles MyBase.Load
      ' Refresh components
      refreshListView()
      refreshControls()
   End Sub

   ''' <summary>
   ''' Each row shows the name and page count, and keeps the WordTemplate in Tag so a selection can
   ''' be mapped back to its template. Clearing the items drops the selection, so callers follow
   ''' this with refreshControls.
   ''' </summary>
   Private Sub refreshListView()
      ListViewTemplate.Items.Clear()
      For Each curTemplate As WordTemplate In WordTemplateList.GetInstance().TemplateList
         Dim lvItem As New ListViewItem(New String() {curTemplate.Name, curTemplate.numberOfPages})
         lvItem.Tag = curTemplate
         ListViewTemplate.Items.Add(lvItem)
      Next


   End Sub

   ''' <summary>
   ''' Walks the items in list order and returns the first one whose index is selected, or Nothing
   ''' when nothing is selected or the list is empty.
   ''' </summary>
   Private Function getListViewSelectedTemplate() As WordTemplate
      ' Return the template
      ' if the template was selected
      ' else
      ' return nothing
      For Each lvItem As ListViewItem In ListViewTemplate.Items
         If ListViewTemplate.SelectedIndices.Contains(lvItem.Index) Then
            Return CType(lvItem.Tag, WordTemplate)
         End If
      Next
      Return Nothing
   End Function

   Private Sub refreshControls()

      ' Editing is offered only to integrators; for other users the button is hidden, not just
      ' disabled.
      ButtonEdit.Visible = FeatureManager.GetInstance().IsIntegrator()

      Dim activeDocFound As Boolean = False
      ' Any exception while asking Word for the active document counts as no document, so the
      ' dialog still opens and only the actions needing a document are disabled.
      Try
         Dim ActiveDoc As Document = Engine.Word.Application.ActiveDocumentOrNothing()
         If ActiveDoc IsNot Nothing Then
            activeDocFound = True
         End If
      Catch
      End Try

      ' Add needs an active document, Delete, Rename and Edit need a selection, and Replace needs
      ' both.
      Dim selectedTemplateFound As Boolean = ListViewTemplate.SelectedItems.Count > 0
      ButtonAdd.Enabled = activeDocFound
      ButtonDelete.Enabled = selectedTemplateFound
      ButtonRename.Enabled = selectedTemplateFound
      ButtonEdit.Enabled = selectedTemplateFound
      ButtonReplace.Enabled = selectedTemplateFound AndAlso activeDocFound

      Dim selectedTemplate As WordTemplate = getListViewSelectedTemplate()
      ' With no selection the preview is cleared, so it never shows a template that is no longer
      ' selected.
      If selectedTemplate IsNot Nothing Then
         ' Update the preview image
         PictureBoxPreview.Image = selectedTemplate.ThumbNail


      Else
         PictureBoxPreview.Image = Nothing
      End If
   End Sub


   Private Sub ButtonAdd_Click(sender As Object, e As EventArgs) Handles ButtonAdd.Click

      Try
         ' Using disposes the input dialog on every path, including the early Exit Sub below,
         ' which still passes through Finally and refreshes the list.
         Using nameInputForm As New NameInputForm(Messages.Instance.Word.Template.AddWindowName, "")
            nameInputForm.ShowDialogForLorviLin()
            If nameInputForm.DialogResult = DialogResult.OK Then
               Dim activeDoc As Document = Engine.Word.Application.ActiveDocumentOrNothing()

               ' The document is read and checked only after the name is entered, so it is the
               ' document active when the user confirms.
               If Not CheckThatDocumentIsValidForTemplate(activeDoc) Then
                  Exit Sub
               End If

               WordTemplateList.GetInstance().AddTemplate(activeDoc, nameInputForm.TextValue, Nothing)

               'If the window was visible close it 
               Dim activeWindow As Window = Engine.Word.Application.ActiveWindow

               ' After a template is added, the user fill pane in the active window is toggled
               ' closed if it is showing.
               If _autoDocUserPaneManager.IsPaneVisible(activeWindow) Then
                  _autoDocUserPaneManager.TogglePane(activeWindow, Nothing)
               End If

            End If
         End Using
      Catch ex As Exception
         ' Failures are logged and shown with the exception text, and the Finally block still
         ' rebuilds the list so it matches the stored templates.
         Log.Fatal("Failed to add the current document as a template.", ex)
         UserDialog.ShowMsgBox(Messages.Instance.Word.Template.AddError & " " & ex.Message, MsgBoxStyle.Critical Or MsgBoxStyle.Question Or MsgBoxStyle.MsgBoxSetForeground, Messages.Instance.Common.TitleError)
      Finally
         refreshListView()
         refreshControls()
      End Try

   End Sub

   ''' <summary>
   ''' Rejects a missing document and any kind of document protection, showing the matching message
   ''' before returning False; callers stop when it returns False.
   ''' </summary>
   Private Shared Function CheckThatDocumentIsValidForTemplate(ByVal activeDoc As Document) As Boolean
      If activeDoc Is Nothing Then
         UserDialog.ShowMsgBox(Messages.Instance.Word.NoDocumentOpened, MsgBoxStyle.Critical Or MsgBoxStyle.Question Or MsgBoxStyle.MsgBoxSetForeground,
                               Messages.Instance.Common.TitleActionImpossible)
         Return False
      End If
      If activeDoc.ProtectionType <> WdProtectionType.wdNoProtection Then
         UserDialog.ShowMsgBox(Messages.Instance.Word.DocIsProtected, MsgBoxStyle.Critical Or MsgBoxStyle.Question Or MsgBoxStyle.MsgBoxSetForeground,
                               Messages.Instance.Common.TitleActionImpossible)
         Return False
      End If

      Return True
   End Function

   Private Sub ButtonDelete_Click(sender As Object, e As EventArgs) Handles ButtonDelete.Click


      Try
         Dim rslt As MsgBoxResult = UserDialog.ShowMsgBox(Messages.Instance.Word.Template.ConfirmDeletion, MsgBoxStyle.OkCancel Or MsgBoxStyle.Information Or
                                                                                                           MsgBoxStyle.MsgBoxSetForeground,
                                                          Messages.Instance.Common.TitleWarning)
         ' Cancelling leaves the template untouched; Finally still runs and refreshes the view.
         If rslt = MsgBoxResult.Cancel Then Exit Sub

         Dim selectedTemplate As WordTemplate = getListViewSelectedTemplate()
         ' The template comes from the current selection; the button is enabled only while a row
         ' is selected.
         WordTemplateList.GetInstance().RemoveTemplate(selectedTemplate)
         refreshListView()
         refreshControls()
      Catch ex As Exception
         Log.Fatal("Failed to delete the selected template.", ex)
         UserDialog.ShowMsgBox(Messages.Instance.Word.Template.DeleteError & " " & ex.Message, MsgBoxStyle.Critical Or MsgBoxStyle.Question Or MsgBoxStyle.MsgBoxSetForeground,
                               Messages.Instance.Common.TitleWarning)
      Finally
         refreshListView()
         refreshControls()
      End Try
   End Sub


   Private Sub ButtonReplace_Click(sender As Object, e As EventArgs) Handles ButtonReplace.Click
      Try

         Dim activeDoc As Document = Engine.Word.Application.ActiveDocumentOrNothing()

         ' The document is checked before the confirmation, so the user is never asked to confirm
         ' a replace that cannot run.
         If Not CheckThatDocumentIsValidForTemplate(activeDoc) Then
            Exit Sub
         End If

         Dim rslt As MsgBoxResult = UserDialog.ShowMsgBox(Messages.Instance.Word.Template.ConfirmReplace, MsgBoxStyle.OkCancel Or MsgBoxStyle.Information Or
                                                                                                           MsgBoxStyle.MsgBoxSetForeground,
                                                          Messages.Instance.Common.TitleWarning)

         If rslt = MsgBoxResult.Cancel Then Exit Sub

         Dim selectedTemplate As WordTemplate = getListViewSelectedTemplate()
         ' The selected template is replaced using the active document that was just checked.
         WordTemplateList.GetInstance().ReplaceTemplate(selectedTemplate, activeDoc)

      Catch ex As Exception
         Log.Fatal("Failed to delete the selected template.", ex)
         UserDialog.ShowMsgBox(Messages.Instance.Word.Template.DeleteError & " " & ex.Message, MsgBoxStyle.Critical Or MsgBoxStyle.Question Or MsgBoxStyle.MsgBoxSetForeground,
                               Messages.Instance.Common.TitleWarning)
      Finally
         refreshListView()
         refreshControls()
      End Try

   End Sub

   Private Sub ButtonRename_Click(sender As Object, e As EventArgs) Handles ButtonRename.Click
      Try
         'Rename selected template
         If ListViewTemplate.SelectedItems.Count > 0 Then
            ' The input is pre-filled with the current name, and the selected template is read
            ' again after the dialog to apply the new name.
            Dim nameInputForm As New NameInputForm(Messages.Instance.Word.Template.RenameWindowName, getListViewSelectedTemplate().Name)
            If Not nameInputForm.Visible Then

               nameInputForm.ShowDialogForLorviLin()
               If nameInputForm.DialogResult = DialogResult.OK Then
                  WordTemplateList.GetInstance().RenameTemplate(getListViewSelectedTemplate(), nameInputForm.TextValue)
               End If
               ' Disposed here because this input form is not wrapped in Using.
               nameInputForm.Dispose()
            End If
         End If
      Catch ex As Exception
         Log.Fatal("Failed to rename the selected template.", ex)
         UserDialog.ShowMsgBox(Messages.Instance.Word.Template.RenameError & " " & ex.Message, MsgBoxStyle.Critical Or MsgBoxStyle.Question Or MsgBoxStyle.MsgBoxSetForeground,
                               Messages.Instance.Common.TitleWarning)
      Finally
         refreshListView()
         refreshControls()
      End Try
   End Sub


   Private Sub ButtonEdit_Click(sender As Object, e As EventArgs) Handles ButtonEdit.Click
      Try

         'Edit selected template
         If ListViewTemplate.SelectedItems.Count > 0 Then

            ' Prepare the callback code. Action will not be done as they can interact very closely with the current environment
            ' here we are currently doing actions around through the user interface, and the way to create a template is through 
            ' the VBA Environment of Microsoft Office, if we stay within the dialog levels we are risking conflicts beteen the different
            ' Active Dialog windows. We need to close this one then do our actions.
            callbackAction = New Action(AddressOf EditTemplateCallback)
            ' The template is captured now because the list view cannot be read once the form has
            ' closed.
            callbackSelectedTemplate = getListViewSelectedTemplate()

            ' Closing raises FormClosing, which dispatches pending changes, and FormClosed, which
            ' clears the instance; control then returns to LaunchForm, which disposes the form and
            ' hands back callbackAction.
            Me.Close()
         End If
      Catch ex As Exception
         Log.Fatal("Failed to edit the selected template.", ex)
         UserDialog.ShowMsgBox(Messages.Instance.Word.Template.EditError & " " & ex.Message, MsgBoxStyle.Critical Or MsgBoxStyle.Question Or MsgBoxStyle.MsgBoxSetForeground,
                               Messages.Instance.Common.TitleWarning)
      End Try
   End Sub

   ''' <summary>
   ''' Runs after the dialog has closed and uses only shared fields, because the form instance is
   ''' disposed by then. The editor is opened with the list's change handler so that events raised
   ''' while opening are recorded there, and the opened template is then passed with the integrator
   ''' pane manager to EditTemplate.
   ''' </summary>
   Private Shared Sub EditTemplateCallback()
      ' We are opening and closing this oject, just as a temporary container for the template
      ' the real REAL template object is known by our template manager who is watching events and creations
      Dim editTemplate As New WordTemplateEditor(callbackSelectedTemplate.TemplatePath, WordTemplateList.GetInstance().TemplatesAndStylesChangeHandler)

      ' So we temporarly open the template, so that all events are triggered and stored automatically
      editTemplate.Open()
      WordTemplateList.GetInstance().EditTemplate(_autoDocIntegratorPaneManager, editTemplate.Template)

   End Sub

   ''' <summary>
   ''' Focus and selection changes all recompute the button states and the preview.
   ''' </summary>
   Private Sub ListViewTemplate_GotFocus(sender As Object, e As EventArgs) Handles ListViewTemplate.GotFocus
      refreshControls()
   End Sub

   Private Sub ListViewTemplate_LostFocus(sender As Object, e As EventArgs) Handles ListViewTemplate.LostFocus
      refreshControls()
   End Sub

   Private Sub ListViewTemplate_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ListViewTemplate.SelectedIndexChanged
      refreshControls()
   End Sub

   ''' <summary>
   ''' Despite the name, this handles ColumnWidthChanged and keeps each column at least 100 pixels
   ''' wide. Setting the width raises the event again, but the width is then 100, so the loop stops.
   ''' </summary>
   Private Sub ListViewTemplate_SizeChanged(sender As Object, e As EventArgs) Handles ListViewTemplate.ColumnWidthChanged
      For Each lvch As ColumnHeader In ListViewTemplate.Columns
         If lvch.Width < 100 Then
            lvch.Width = 100
         End If
      Next
   End Sub

   Private Sub Form_KeyPress(sender As Object, e As KeyPressEventArgs) Handles Me.KeyPress
      ' Escape closes the dialog the same way as the window's close box, so pending changes are
      ' still dispatched.
      If e.KeyChar = ChrW(Keys.Escape) Then
         Me.Close()
      End If
   End Sub


   Private Sub WordTemplatesEditForm_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
      ' Runs on every close, whether through Edit, Escape or the close box, so template and style
      ' changes made in the dialog are dispatched before control returns.
      WordTemplateList.GetInstance().TemplatesAndStylesChangeHandler.DispatchEventIfNeeded()

   End Sub

#Region " Dialog Paint "

   ''' <summary>
   ''' Four shades for the resize grip, from darkest to white; each is parsed from a hex ARGB string
   ''' with full alpha.
   ''' </summary>
   Private ReadOnly dotColor1 As Color = Color.FromArgb(Integer.Parse("#FFAAAAAA".Replace("#", ""), NumberStyles.HexNumber))
   Private ReadOnly dotColor2 As Color = Color.FromArgb(Integer.Parse("#FFCFCFCF".Replace("#", ""), NumberStyles.HexNumber))
   Private ReadOnly dotColor3 As Color = Color.FromArgb(Integer.Parse("#FFE2E2E2".Replace("#", ""), NumberStyles.HexNumber))
   Private ReadOnly dotColor4 As Color = Color.FromArgb(Integer.Parse("#FFFFFFFF".Replace("#", ""), NumberStyles.HexNumber))

   Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
      MyBase.OnPaint(e)
      ' DrawRectangle covers Width+1 by Height+1 pixels, so shrinking by one keeps the border
      ' inside the client area: for a 400x300 client, R becomes 399x299 and the outline covers
      ' pixels 0 to 399 and 0 to 299.
      Dim R As System.Drawing.Rectangle = Me.ClientRectangle
      R.Width -= 1
      R.Height -= 1
      Dim borderColor As Color = Color.FromArgb(Integer.Parse("#FF646464".Replace("#", ""), NumberStyles.HexNumber))
      e.Graphics.DrawRectangle(New Pen(New SolidBrush(borderColor)), R)

      ' The grip is drawn only when the form can be resized, meaning its minimum and maximum sizes
      ' differ.
      If Not MinimumSize = MaximumSize Then
         R.Width -= 1
         R.Height -= 1
         ' After the second shrink a 400x300 client gives R 398x298, so a 9x9 square at (389,289)
         ' is cleared to the back color before the dots are drawn.
         e.Graphics.FillRectangle(New SolidBrush(BackColor), R.Width - 9, R.Height - 9, 9, 9)
         ' The six dots sit at offsets 3, 6 and 9 from the corner, forming a triangle that points
         ' to the bottom-right corner. Each dot is a 2x2 block: dotColor1 at the base pixel, for
         ' example (395,295) with R 398x298.
         e.Graphics.FillRectangle(New SolidBrush(dotColor1), R.Width - 3, R.Height - 3, 1, 1)
         e.Graphics.FillRectangle(New SolidBrush(dotColor1), R.Width - 6, R.Height - 3, 1, 1)
         e.Graphics.FillRectangle(New SolidBrush(dotColor1), R.Width - 3, R.Height - 6, 1, 1)
         e.Graphics.FillRectangle(New SolidBrush(dotColor1), R.Width - 9, R.Height - 3, 1, 1)
         e.Graphics.FillRectangle(New SolidBrush(dotColor1), R.Width - 6, R.Height - 6, 1, 1)
         e.Graphics.FillRectangle(New SolidBrush(dotColor1), R.Width - 3, R.Height - 9, 1, 1)
         ' The dotColor2 pixel sits one row above each base pixel, for example (395,294).
         e.Graphics.FillRectangle(New SolidBrush(dotColor2), R.Width - 3, R.Height - 3 - 1, 1, 1)
         e.Graphics.FillRectangle(New SolidBrush(dotColor2), R.Width - 6, R.Height - 3 - 1, 1, 1)
         e.Graphics.FillRectangle(New SolidBrush(dotColor2), R.Width - 3, R.Height - 6 - 1, 1, 1)
         e.Graphics.FillRectangle(New SolidBrush(dotColor2), R.Width - 9, R.Height - 3 - 1, 1, 1)
         e.Graphics.FillRectangle(New SolidBrush(dotColor2), R.Width - 6, R.Height - 6 - 1, 1, 1)
         e.Graphics.FillRectangle(New SolidBrush(dotColor2), R.Width - 3, R.Height - 9 - 1, 1, 1)
         ' The dotColor3 pixel sits one column left of each base pixel, for example (394,295).
         e.Graphics.FillRectangle(New SolidBrush(dotColor3), R.Width - 3 - 1, R.Height - 3, 1, 1)
         e.Graphics.FillRectangle(New SolidBrush(dotColor3), R.Width - 6 - 1, R.Height - 3, 1, 1)
         e.Graphics.FillRectangle(New SolidBrush(dotColor3), R.Width - 3 - 1, R.Height - 6, 1, 1)
         e.Graphics.FillRectangle(New SolidBrush(dotColor3), R.Width - 9 - 1, R.Height - 3, 1, 1)
         e.Graphics.FillRectangle(New SolidBrush(dotColor3), R.Width - 6 - 1, R.Height - 6, 1, 1)
         e.Graphics.FillRectangle(New SolidBrush(dotColor3), R.Width - 3 - 1, R.Height - 9, 1, 1)
         ' The white dotColor4 pixel fills the upper-left corner of each 2x2 block, for example
         ' (394,294), which gives the dots a raised look.
         e.Graphics.FillRectangle(New SolidBrush(dotColor4), R.Width - 3 - 1, R.Height - 3 - 1, 1, 1)
         e.Graphics.FillRectangle(New SolidBrush(dotColor4), R.Width - 6 - 1, R.Height - 3 - 1, 1, 1)
         e.Graphics.FillRectangle(New SolidBrush(dotColor4), R.Width - 3 - 1, R.Height - 6 - 1, 1, 1)
         e.Graphics.FillRectangle(New SolidBrush(dotColor4), R.Width - 9 - 1, R.Height - 3 - 1, 1, 1)
         e.Graphics.FillRectangle(New SolidBrush(dotColor4), R.Width - 6 - 1, R.Height - 6 - 1, 1, 1)
         e.Graphics.FillRectangle(New SolidBrush(dotColor4), R.Width - 3 - 1, R.Height - 9 - 1, 1, 1)
      End If
   End Sub

#End Region

End Class
End Namespace
