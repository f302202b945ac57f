' Pastes stored Word ranges, each marked by a bookmark in a cached file, at the current selection.
' The shared Insert copies the bookmarked range from a temporary copy of the file and pastes it
' through the clipboard wrapper. If that paste fails, TryCopyPaste either rethrows or retries
' after putting a space before the source. The retry then removes that space from the pasted
' result.
Imports LorviLin.Common
Imports LorviLin.Common.Exceptions
Imports LorviLin.Common.Logging
Imports LorviLin.Engine.LibraryV2.Storage.LocalCache
Imports LorviLin.Engine.LibraryV2.Storage.Word.Document
Imports LorviLin.Engine.LibraryV2.Tracking
Imports LorviLin.Engine.Tools
Imports LorviLin.Engine.Tools.NinjectHelpers
Imports LorviLin.Engine.Tools.TemporaryDocument
Imports LorviLin.Engine.Tools.WindowsAPI

Namespace LibraryV2.Insert
Partial Friend Class RangesInserter: Implements IItemsInserter
	''' <summary>
	''' The same character is inserted before the source and later compared and removed at the
	''' destination, so both steps depend on this value.
	''' </summary>
	Const Space As String = " "
	Private ReadOnly _cachedRange As IEnumerable(Of ICache(Of IStoredRange))

	Public Sub New(cachedRange As ICache(Of IStoredRange))
		_cachedRange = {cachedRange}
	End Sub
	Public Sub New(cachedRange As IEnumerable(Of ICache(Of IStoredRange)))
		_cachedRange = cachedRange
	End Sub
	Public Sub Insert() Implements IItemsInserter.Insert
		For Each cachedRange In _cachedRange
			Insert(cachedRange)
		Next
	End Sub
	''' <summary>
	''' The destination is read from the selection before the copy is opened. The temporary copy is
	''' disposed only after the paste, so the source range stays usable while it is copied. The
	''' counter is incremented only if no step threw.
	''' </summary>
	Public Shared Sub Insert(cachedRange As ICache(Of IStoredRange))
		Dim libraryInsertionTracker = NinjectKernel.[Get](Of ILibraryInsertionTracking)()
		libraryInsertionTracker.TrackInsertion(cachedRange)
		Dim selection As Microsoft.Office.Interop.Word.Selection = Engine.Word.Application.Selection
		Dim destinationRange = selection.Range
		Using temporaryCopy = New TemporaryDocumentCopy(cachedRange.CachedStorageUnit.GetContentFile())
			Dim document = temporaryCopy.OpenFile(True)
			Dim sourceRange = GetRange(cachedRange, document)
			ClipboardAPI.ClipboardWrapper.CopyPasteAction(
				Sub() TryCopyPaste(cachedRange, sourceRange, destinationRange))
		End Using
		NinjectKernel.[Get](Of IInsertionsCounter)().IncrementCounter(cachedRange.StoredItem)
	End Sub

	Private Shared Function GetRange(cachedRange As ICache(Of IStoredRange), document As Microsoft.Office.Interop.Word.Document) As Microsoft.Office.Interop.Word.Range
		' The cached file must contain a bookmark named by the stored item's BookmarkName. That
		' bookmark's range is the content that gets copied.
		Return document.Bookmarks(cachedRange.StoredItem.BookmarkName).Range
	End Function

	Private Shared Sub TryCopyPaste(cachedRange As ICache(Of IStoredRange), sourceRange As Microsoft.Office.Interop.Word.Range,
	                                destinationRange As Microsoft.Office.Interop.Word.Range)
		Try
			sourceRange.Copy()
			InsertTheContentOfClipboardAtRange(destinationRange)
		Catch e As Exception
			Log.[Error](
				"Paste failed, most likely because the source is a shape in line with text.",
				e)

			' The version is checked before the story type. Below 2013 the error always names
			' text, and only a main-story destination on 2013 or later goes on to the retry.
			If OfficeVersionHelper.GetMajorVersionNumber() < Enums.OfficeVersions.v2013 Then
				Log.[Error](
					"Office version < 2013, so it's not the bug with a shape in line with text  => not trying to paste again.")
				Throw New ErrorMessageException(
					String.Format(Language.Messages.LibraryV2.Insert.CouldNotInsertText, cachedRange.StoredItem.Name), e)
			End If
			If destinationRange.StoryType <> Microsoft.Office.Interop.Word.WdStoryType.wdMainTextStory Then
				Log.[Error](
					"The destination range is in a special 'story' (header or footer for example). inserting a space before in the source range could crash Word => not trying to paste again")
				Throw New ErrorMessageException(
					String.Format(Language.Messages.LibraryV2.Insert.CouldNotInsertDrawingObject, cachedRange.StoredItem.Name), e)
			End If
			TryCopyPasteAfterInsertingASpaceBeforeSourceRange(cachedRange, sourceRange, destinationRange)
		End Try
	End Sub

	Private Shared Sub TryCopyPasteAfterInsertingASpaceBeforeSourceRange(cachedRange As ICache(Of IStoredRange),
	                                                                     sourceRange As Microsoft.Office.Interop.Word.Range,
	                                                                     destinationRange As Microsoft.Office.Interop.Word.Range)
		' The space goes into the temporary copy, not the user's document. It widens the range
		' that the next Copy takes.
		sourceRange.InsertBefore(Space) 'Work around for Office bug
		sourceRange.Copy()
		Try
			InsertTheContentOfClipboardAtRange(destinationRange, True)
		Catch ex As Exception
			Throw New ErrorMessageException(
				String.Format(Language.Messages.LibraryV2.Insert.CouldNotInsertText, cachedRange.StoredItem.Name),
				ex)
		End Try
	End Sub

	Private Shared Sub InsertTheContentOfClipboardAtRange(range As Microsoft.Office.Interop.Word.Range,
	                                                      Optional removeFirstBlankSpaceIfAny As Boolean = False)
		Dim application = Engine.Word.Application
		ToolsWord.TryToStartCustomRecord(application, Language.Messages.LibraryV2.Insert.InsertFromLibrary)
		If application.Selection.Type = Microsoft.Office.Interop.Word.WdSelectionType.wdSelectionShape Then
			range.Collapse() 'to avoid "Shape too big" error, or to overwrite if there is a shape or text selection (experimental, not tested)
		End If
		range.Paste()
		RemoveFromRangeFirstBlankSpace(range, removeFirstBlankSpaceIfAny)
		ToolsWord.TryToEndCustomRecord(application, False, "")
	End Sub

	Private Shared Sub RemoveFromRangeFirstBlankSpace(range As Microsoft.Office.Interop.Word.Range,
	                                                  removeFirstBlankSpaceIfAny As Boolean)
		If removeFirstBlankSpaceIfAny Then
			range.Collapse()
			' Collapse with no argument moves to the start, so only the first character there is
			' checked. Just one space is removed, so a source that already began with a space
			' keeps its own.
			If range.Characters(1).Text = Space Then
				range.Delete(Microsoft.Office.Interop.Word.WdUnits.wdCharacter, 1)
			End If
		End If
	End Sub
End Class
End Namespace
