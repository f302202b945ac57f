' Parses an iManage window caption into a document number, version, name and database, and can
' write an .nrl file that points at that document. The constructor never throws: if parsing fails,
' the whole caption becomes the document name. FriendlyName and CreateNrlFile are built from the
' parsed fields.
Imports System.IO
Imports System.Text.RegularExpressions
Imports LorviLin.Common.Logging
Imports LorviLin.Engine.Config

Namespace ImportExcel.Helpers.Imanage
Public Class IManageDocument

	Public ReadOnly Property DocNumber As String

	Public ReadOnly Property DocVersion As String

	Public ReadOnly Property DocumentName As String

	Public ReadOnly Property DataBase As String

	Public ReadOnly Property FriendlyName As String
		Get
			Return _DocumentName + " (Imanage, N° " + DocNumber + ", v" + _DocVersion + ")"
		End Get
	End Property

	Public Const CaptionSeparator = " - "

	Public Sub New(windowCaption As String)
		Try
			' The name is the second segment after splitting on CaptionSeparator. Regex.Split
			' treats the separator as a pattern, and " - " contains no special characters.
			_DocumentName = Regex.Split(windowCaption, CaptionSeparator)(1)
			Dim posV = windowCaption.IndexOf("v")
			Dim posStarLT = windowCaption.IndexOf("<")
			' Example: for the caption "#123v4<DB> - Report", the first character is skipped,
			' posV=4 gives the number "123", posStarLT=6 gives the version "4", and the text
			' between "<" and ">" gives the database "DB".
			_DocNumber = windowCaption.Substring(1, posV - 1)
			_DocVersion = windowCaption.Substring(posV + 1, posStarLT - posV - 1)
			_DataBase = windowCaption.Substring(posStarLT + 1, windowCaption.IndexOf(">") - posStarLT - 1)
			Log.Info($"document name {_DocumentName}, retrieved from {windowCaption}", Nothing, ".ctor", "F:\WorkDir\1\s\Engine\ExcelExport\Helpers\IManage\IManageDocument.vb", 38)
		Catch ex As Exception
			' An index that is out of range, or a missing second segment, lands here, and the
			' fields that were not yet assigned keep their defaults.
			Log.[Error]($"Failed to parse IManage document name from {windowCaption}. Use caption as document name.", Nothing, ".ctor", "F:\WorkDir\1\s\Engine\ExcelExport\Helpers\IManage\IManageDocument.vb", 40)
			_DocumentName = windowCaption
		End Try
	End Sub

	Public Sub CreateNrlFile(filePath As String)
		Using sw = File.CreateText(filePath)
			Dim server = AccountSettings.EffectiveSettings.EffectiveSettings.Instance.IManageServerName
			' The content is the configured server name, a line feed, then one nrtdms reference
			' built from the server, database, document number and version; a newline and a
			' [Version] line follow.
			Dim content = $"{server}{ControlChars.Lf}!nrtdms:0:!session:{server}:!database:{DataBase}:!document:{DocNumber},{DocVersion}:"
			Dim writtenText As String = content + Environment.NewLine + "[Version]"
			sw.Write(writtenText)
			Log.Info($"NRL file created in {filePath}, with code: {content}", Nothing, "CreateNrlFile", "F:\WorkDir\1\s\Engine\ExcelExport\Helpers\IManage\IManageDocument.vb", 51)

		End Using
	End Sub

End Class
End Namespace
