' Opens a new Lotus Notes memo through late-bound COM automation in one of three ways: with an
' HTML body, with an Excel range or chart pasted as a picture, or with subject, recipients and
' file attachments. Each method starts a Notes session and opens the user's mail database if it is
' not already open. If that step fails, it shows an error dialog, logs the error and exits.
' Otherwise it builds the memo, marks it to be saved on send and shows it in the Notes editor. It
' then releases the COM references it holds through ToolsPpt.NaR. The private constructor leaves
' only the shared methods usable.
Imports Microsoft.Office.Interop
Imports LorviLin.Common
Imports LorviLin.Common.Language
Imports LorviLin.Common.Logging

Namespace Tools.MailToolbox
Public Class LotusToolBox

	Private Sub New()

	End Sub

	Public Shared Sub PopWithHtmlBody(ByVal HTMLbody As String)

		Dim objNotesSession As Object
		Dim objNotesDatabase As Object
		Dim objMailDoc As Object
		Dim objRtParent As Object
		Dim objRtChild As Object
		Dim objStream As Object
		Dim objWorkspace As Object

		'ouvre l'instance Notesestion
		'adapté selon version suivant version :
		Try
			objNotesSession = CreateObject("Notes.NotesSession")
			objNotesDatabase = objNotesSession.GETDATABASE("", "")
			If objNotesDatabase.ISOPEN = False Then
				objNotesDatabase.OPENMAIL()
			End If
		Catch ex As Exception
			UserDialog.ShowMsgBox(Messages.Instance.Mail.LotusMissing, Microsoft.VisualBasic.MsgBoxStyle.Critical + Microsoft.VisualBasic.MsgBoxStyle.MsgBoxSetForeground, Messages.Instance.Common.TitleActionImpossible)
			Log.Error(Messages.Instance.Mail.LotusMissing, ex)
			Exit Sub
		End Try

		' CONVERTMIME is turned off while the MIME body is built so Notes keeps the content as
		' MIME; it is set back to True after the memo is displayed.
		objNotesSession.CONVERTMIME = False
		'can create mail doc :
		objMailDoc = objNotesDatabase.CREATEDOCUMENT

		'add anything :
		objMailDoc.Form = "Memo"
		objMailDoc.SAVEMESSAGEONSEND = True

		' The HTML goes into a child MIME entity under a parent entity created on the memo. The
		' text is written to a Notes stream, and SETCONTENTFROMTEXT copies it in with an HTML
		' content type before the stream is closed.
		objRtParent = objMailDoc.CREATEMIMEENTITY
		objRtChild = objRtParent.CREATECHILDENTITY
		objStream = objNotesSession.CREATESTREAM
		objStream.WRITETEXT(HTMLbody)
		objRtChild.SETCONTENTFROMTEXT(objStream, "text/html;charset=iso-8859-1", 1726)
		objStream.Close()
		objStream.Truncate()
		'if happen on top layer:
		WindowsAPI.NativeAPI.TrySetForeGroundWindow(Process.GetCurrentProcess().Handle)

		'display the mail:
		objWorkspace = CreateObject("Notes.NotesUIWorkspace")
		objWorkspace.EditDocument("True", objMailDoc)

		'to reset the default mime content to its original value
		objNotesSession.CONVERTMIME = True


		ToolsPpt.NaR(objNotesSession)
		ToolsPpt.NaR(objNotesDatabase)
		ToolsPpt.NaR(objMailDoc)
		ToolsPpt.NaR(objRtParent)
		ToolsPpt.NaR(objRtChild)
		ToolsPpt.NaR(objStream)
	End Sub

	''' <summary>
	''' rngOrChart is late-bound: its application property supplies the Excel instance. Only a
	''' Range, ChartObject or Chart is copied to the clipboard; for any other type, Paste inserts
	''' whatever the clipboard already holds.
	''' </summary>
	Public Shared Sub PopMailAndPaste(ByVal rngOrChart As Object, ByVal pictureAppearance As MsExcel.XlPictureAppearance)

		Dim objNotesSession As Object
		Dim objNotesDatabase As Object
		Dim objMailDoc As Object
		Dim objWorkspace As Object
		Dim objMailRtf As Object
		Dim xlXp As MsExcel.Application

		'ouvre l'instance Notesestion
		'adapté selon version suivant version :

		Try
			objNotesSession = CreateObject("Notes.NotesSession")
			objNotesDatabase = objNotesSession.GETDATABASE("", "")
			If Not objNotesDatabase.ISOPEN Then
				objNotesDatabase.OPENMAIL
			End If
		Catch ex As Exception
			UserDialog.ShowMsgBox(Messages.Instance.Mail.LotusMissing, Microsoft.VisualBasic.MsgBoxStyle.Critical + Microsoft.VisualBasic.MsgBoxStyle.MsgBoxSetForeground, Messages.Instance.Common.TitleActionImpossible)
			Log.[Error](Messages.Instance.Mail.LotusMissing, ex)
			Exit Sub
		End Try

		'can create mail doc :
		objMailDoc = objNotesDatabase.CREATEDOCUMENT
		objMailDoc.Form = "Memo"
		objMailDoc.SAVEMESSAGEONSEND = True


		'display the mail:
		objWorkspace = CreateObject("Notes.NotesUIWorkspace")
		' The memo must be open in the editor before the workspace can return it as the current UI
		' document used for the paste.
		objWorkspace.EditDocument("True", objMailDoc)


		objMailRtf = objWorkspace.currentdocument
		xlXp = rngOrChart.application

		If TypeOf rngOrChart Is MsExcel.Range OrElse TypeOf rngOrChart Is MsExcel.ChartObject OrElse TypeOf rngOrChart Is MsExcel.Chart Then
			Dim referencedPictureCopier As PictureCopier = New PictureCopier(pictureAppearance)
			referencedPictureCopier.CopyPictureAsDisplayedImproved(rngOrChart, xlXp)
		End If


		' Moves the cursor to the Body field first so the pasted picture lands in the message
		' body.
		objMailRtf.gotofield("Body")
		objMailRtf.Paste()

		'if happen on top layer:
		WindowsAPI.NativeAPI.TrySetForeGroundWindow(Process.GetCurrentProcess().Handle)

		ToolsPpt.NaR(objNotesSession)
		ToolsPpt.NaR(objNotesDatabase)
		ToolsPpt.NaR(objMailDoc)
	End Sub

	Public Shared Sub PopWithAttachments(ByVal sendto As String, ByVal subject As String, filePaths As List(Of String))

		Dim objNotesSession As Object
		Dim objNotesDatabase As Object
		Dim objMailDoc As Object
		Dim objRT As Object
		Dim objWorkspace As Object

		Try
			objNotesSession = CreateObject("Notes.NotesSession")
			objNotesDatabase = objNotesSession.GETDATABASE("", "")
			If Not objNotesDatabase.ISOPEN Then
				objNotesDatabase.OPENMAIL
			End If
		Catch ex As Exception
			UserDialog.ShowMsgBox(Messages.Instance.Mail.LotusMissing, Microsoft.VisualBasic.MsgBoxStyle.Critical + Microsoft.VisualBasic.MsgBoxStyle.MsgBoxSetForeground, Messages.Instance.Common.TitleActionImpossible)
			Log.Error(Messages.Instance.Mail.LotusMissing, ex)
			Exit Sub
		End Try

		'can create mail doc :
		objMailDoc = objNotesDatabase.CREATEDOCUMENT

		'add anything :
		objMailDoc.Form = "Memo"
		objMailDoc.SAVEMESSAGEONSEND = True

		' A failure setting subject or recipients is only logged, so the memo still opens and the
		' user can fill these in by hand.
		Try
			objMailDoc.APPENDITEMVALUE("Subject", subject)
			objMailDoc.APPENDITEMVALUE("SendTo", sendto)
		Catch e As Exception
			Log.Error("Error creating Lotus subject and sendTo fields", e)
		End Try

		' All attachments are embedded in a single Body rich-text item.
		objRT = objMailDoc.CREATERICHTEXTITEM("Body")

		' One attachment is embedded per path, in list order. An empty list gives a memo with no
		' attachments.
		For Each filePath As String In filePaths
			objRT.EMBEDOBJECT(1454, "", filePath, "Attachment")
		Next

		WindowsAPI.NativeAPI.TrySetForeGroundWindow(Process.GetCurrentProcess().Handle)
		'display the mail:
		objWorkspace = CreateObject("Notes.NotesUIWorkspace")
		objWorkspace.EditDocument("True", objMailDoc)

		ToolsPpt.NaR(objNotesSession)
		ToolsPpt.NaR(objNotesDatabase)
		ToolsPpt.NaR(objMailDoc)
		ToolsPpt.NaR(objRT)
	End Sub


End Class
End Namespace
