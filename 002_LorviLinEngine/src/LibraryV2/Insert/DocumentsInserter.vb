' Inserts cached library documents into Word as new documents based on each cached content file.
' The instance Insert passes the cached documents one by one, in order, to the shared Insert, so
' the first failure stops the rest. The shared Insert rethrows any failure wrapped in a message
' that names the item.
Imports System.IO
Imports System.Reflection
Imports LorviLin.Common
Imports LorviLin.Common.Enums
Imports LorviLin.Common.Exceptions
Imports LorviLin.Common.Logging
Imports LorviLin.Engine.LibraryV2.Storage.LocalCache
Imports LorviLin.Engine.LibraryV2.Storage.StoredContent
Imports LorviLin.Engine.LibraryV2.Storage.Word.Document
Imports LorviLin.Engine.LibraryV2.Tracking
Imports LorviLin.Engine.Tools
Imports LorviLin.Engine.Tools.NinjectHelpers

Namespace LibraryV2.Insert
Friend Class DocumentsInserter: Implements IItemsInserter
	''' <summary>
	''' The single-document constructor wraps its argument in a one-element array, so both
	''' constructors feed the same loop.
	''' </summary>
	Private ReadOnly _cachedDocument As IEnumerable(Of ICache(Of IStoredDocument))

	Public Sub New(cachedDocument As ICache(Of IStoredDocument))
		_cachedDocument = {cachedDocument}
	End Sub
	Public Sub New(cachedDocument As IEnumerable(Of ICache(Of IStoredDocument)))
		_cachedDocument = cachedDocument
	End Sub
	Public Sub Insert() Implements IItemsInserter.Insert
		For Each cachedDocument In _cachedDocument
			DocumentsInserter.Insert(cachedDocument)
		Next
	End Sub
	''' <summary>
	''' Tracking runs before the Try, so an insertion is tracked even when it then fails. The
	''' counter is incremented only after every step has succeeded, and the new document is
	''' returned.
	''' </summary>
	Public Shared Function Insert(cachedDocument As ICache(Of IStoredDocument)) As Microsoft.Office.Interop.Word.Document
		Dim libraryInsertionTracker = NinjectKernel.[Get](Of ILibraryInsertionTracking)()
		libraryInsertionTracker.TrackInsertion(cachedDocument)
		Try
			Dim documentFile As FileInfo = cachedDocument.CachedStorageUnit.GetContentFile()
			Dim application As Microsoft.Office.Interop.Word.Application = Engine.Word.Application
			Dim document As Microsoft.Office.Interop.Word.Document = AddDocument(application, documentFile)
			ChangeAuthorName(document, application.UserName)
			AdjustWindowName(documentFile, document)
			NinjectKernel.[Get](Of IInsertionsCounter)().IncrementCounter(cachedDocument.StoredItem)
			Return document
		Catch ex As Exception
			Throw New ErrorMessageException(
				String.Format(Common.Language.Messages.LibraryV2.Insert.CouldNotInsertDocument, cachedDocument.StoredItem.Name),
				ex)
		End Try
	End Function
	Private Shared Function AddDocument(application As Microsoft.Office.Interop.Word.Application,
	                                    file As FileInfo) As Microsoft.Office.Interop.Word.Document

		Dim documents As Microsoft.Office.Interop.Word.Documents = application.Documents
		' Documents.Add uses the cached file as the template for a new document instead of opening
		' the file itself. Visible is left at its default.
		Dim document As Microsoft.Office.Interop.Word.Document =
			    documents.Add(file.FullName, False, Microsoft.Office.Interop.Word.WdDocumentType.wdTypeDocument,
			                  Missing.Value)

		' This applies only when the major version equals OfficeVersions.v2010 and the view is
		' Normal. All other views are left unchanged.
		If OfficeVersionHelper.GetMajorVersionNumber() =
		   OfficeVersions.v2010 AndAlso document.ActiveWindow.View.Type =
		   Microsoft.Office.Interop.Word.WdViewType.wdNormalView Then
			document.ActiveWindow.View.Type = Microsoft.Office.Interop.Word.WdViewType.wdPrintView
		End If
		Return document
	End Function

	Private Shared Sub ChangeAuthorName(document As Microsoft.Office.Interop.Word.Document, name As String)
		Try
			' Author is set to the Word user name. Any failure here is ignored, so it cannot stop
			' the insertion.
			document.BuiltInDocumentProperties("Author").Value = name
		Catch
		End Try
	End Sub

	Private Shared Sub AdjustWindowName(file As FileInfo, document As Microsoft.Office.Interop.Word.Document)
		Try
			' The caption uses the file name without its extension, so "Report.docx" becomes
			' "Report". If that fails it falls back to the document's own name, and both failures
			' are only logged.
			document.ActiveWindow.Caption = Path.GetFileNameWithoutExtension(file.Name)
		Catch ex As Exception
			Log.Info("Couldn't adjust window name using file name", ex)
			Try
				document.ActiveWindow.Caption = document.Name
			Catch ex2 As Exception
				Log.Info("Couldn't adjust window name using workbook name", ex2)
			End Try
		End Try
	End Sub
End Class
End Namespace
