Imports System.Collections.Generic
Imports System.Linq

Imports LorviLin.Engine.LibraryV2.Insert.Shapes
Imports LorviLin.Engine.LibraryV2.Storage.Excel.SheetDeck
Imports LorviLin.Engine.LibraryV2.Storage.Excel.Workbook
Imports LorviLin.Engine.LibraryV2.Storage.LocalCache
Imports LorviLin.Engine.LibraryV2.Storage.PowerPoint.DynamicTemplate
Imports LorviLin.Engine.LibraryV2.Storage.PowerPoint.Shape
Imports LorviLin.Engine.LibraryV2.Storage.PowerPoint.SlideDeck
Imports LorviLin.Engine.LibraryV2.Storage.Shape
Imports LorviLin.Engine.LibraryV2.Storage.StoredContent
Imports LorviLin.Engine.LibraryV2.Storage.Word.Document
Imports LorviLin.Engine.Tools.Extensions
Imports LorviLin.Engine.Tools.WindowsAPI
Imports LorviLin.Stats.Tracking
Imports LorviLin.Common

Namespace LibraryV2.Insert
	''' <summary>
	''' Class handling inserting any multiple <see cref="ICachedItem">cached items</see>
	''' </summary>
	Friend Class ItemsInserter
		Implements IItemsInserter

		''' <summary>
		''' More than this many items shows a warning and nothing is inserted. Exactly twenty is
		''' still accepted.
		''' </summary>
		Private Const MaxInsertedItems As Integer = 20

		Private ReadOnly _cachedItems As List(Of ICache(Of IStoredItem))
		Private ReadOnly _userInsertItemExtraStat As LorviLinActions

		' Constructor
		''' <summary>
		''' Constructor for <see cref="ItemsInserter"/>
		''' </summary>
		''' <param name="cachedItems">List of cached items to insert</param>
		''' <param name="userInsertItemExtraStat">Extra stat to add when inserting items with a 'User Action'</param>
		Public Sub New(cachedItems As List(Of ICache(Of IStoredItem)), userInsertItemExtraStat As LorviLinActions)
			_cachedItems = cachedItems
			_userInsertItemExtraStat = userInsertItemExtraStat
		End Sub

		' Insert
		''' <summary>
		''' Insert items, only if they are <b>all of the same type</b>
		''' </summary>
		Public Sub Insert() Implements IItemsInserter.Insert
			' The count is checked before the type check, so an oversized selection gets only the
			' count warning.
			If _cachedItems.Count > MaxInsertedItems Then
				UserDialog.ShowMsgBox(String.Format(Language.Messages.LibraryV2.Insert.CannotInsertMoreThanXItems, MaxInsertedItems), MsgBoxStyle.Exclamation, Language.Messages.Instance.Common.TitleWarning)
				Return
			End If

			Dim itemsInserter As IItemsInserter = CreateInserter()

			' Nothing comes back only when the items are of different types. The message has
			' already been shown, so return silently.
			If itemsInserter Is Nothing Then
				Return
			End If

			itemsInserter.Insert()
		End Sub

		''' <summary>
		''' Builds one inserter for each supported item type and returns the only one that has
		''' items. Single throws if no flag is true. That happens for an empty list, or for items
		''' whose type matches none of the eight interfaces. It also throws if one item type
		''' implements two of these interfaces, because more than one flag is then true.
		''' </summary>
		Private Function CreateInserter() As IItemsInserter

			If ItemsAreNotAllOfTheSameType() Then
				UserDialog.ShowMsgBox(Language.Messages.LibraryV2.Insert.CannotInsertDifferentTypesOfItems, MsgBoxStyle.Exclamation, Language.Messages.Instance.Common.TitleActionImpossible)
				Return Nothing
			End If

			' Get all "shapes"
			Dim cachedShapes As List(Of ICache(Of IPowerpointStoredShape)) = _cachedItems.OfType(Of ICache(Of IPowerpointStoredShape))().ToList()
			Dim cachedSlides As List(Of ICache(Of IStoredSlideDeck)) = _cachedItems.OfType(Of ICache(Of IStoredSlideDeck))().ToList()
			Dim cachedWorkbook As List(Of ICache(Of IStoredWorkbook)) = _cachedItems.OfType(Of ICache(Of IStoredWorkbook))().ToList()
			Dim cachedSheets As List(Of ICache(Of IStoredSheetDeck)) = _cachedItems.OfType(Of ICache(Of IStoredSheetDeck))().ToList()
			Dim cachedDocuments As List(Of ICache(Of IStoredDocument)) = _cachedItems.OfType(Of ICache(Of IStoredDocument))().ToList()
			Dim cachedRanges As List(Of ICache(Of IStoredRange)) = _cachedItems.OfType(Of ICache(Of IStoredRange))().ToList()
			Dim cachedShapesV2 As List(Of ICache(Of IStoredShape)) = _cachedItems.OfType(Of ICache(Of IStoredShape))().ToList()
			Dim cachedDynamicTemplates As List(Of ICache(Of IStoredDynamicTemplate)) = _cachedItems.OfType(Of ICache(Of IStoredDynamicTemplate))().ToList()

			' Keys are new instances, so Add never meets a duplicate key. All eight inserters are
			' built, and the unused ones receive empty lists.
			Dim possibleInserters As Dictionary(Of IItemsInserter, Boolean) = New Dictionary(Of IItemsInserter, Boolean)
			' NOTE : Using the "Boolean-value" Dictionary is only used because a rewrite is in progress, with the goal of using only one inserter, and not many like here.
			' The rewrite occur progressively, so, for a while, we may have still multiple inserters, each may handle only a subset of items.
			' The intent here, with the boolean, is to use only ONE inserter that will check if it can handle one of the item of the subset. The others, receiving false, will
			possibleInserters.Add(New OldPowerPointShapesInserter(cachedShapes), cachedShapes.Any())
			possibleInserters.Add(New Slides.SlidesInserter(cachedSlides, _userInsertItemExtraStat), cachedSlides.Any())
			possibleInserters.Add(New WorkbooksInserter(cachedWorkbook), cachedWorkbook.Any())
			possibleInserters.Add(New SheetsInserter(cachedSheets), cachedSheets.Any())
			possibleInserters.Add(New DocumentsInserter(cachedDocuments), cachedDocuments.Any())
			possibleInserters.Add(New RangesInserter(cachedRanges), cachedRanges.Any())
			possibleInserters.Add(New ShapesInserter(cachedShapesV2, _userInsertItemExtraStat), cachedShapesV2.Any())
			possibleInserters.Add(New DynamicTemplateInserter(cachedDynamicTemplates), cachedDynamicTemplates.Any())

			Return possibleInserters.Single(Function(kvp) kvp.Value = True).Key
		End Function

		Private Function ItemsAreNotAllOfTheSameType() As Boolean
			' This compares concrete runtime types, not the interfaces filtered below. Two classes
			' implementing the same stored interface are still rejected as different. An empty or
			' single-item list returns False.
			Return _cachedItems.Select(Function(item) item.[GetType]()).Distinct().Count() > 1
		End Function
	End Class

	''' <summary>
	''' Class handling inserting any multiple <see cref="IPowerpointStoredShape">IPowerpointStoredShape</see>
	''' </summary>
	Friend Class OldPowerPointShapesInserter
		Inherits ShapesInserterBase(Of IPowerpointStoredShape)

		Public Sub New(cachedShape As ICache(Of IPowerpointStoredShape))
			MyBase.New(cachedShape)
		End Sub

		Public Sub New(cachedShapes As IEnumerable(Of ICache(Of IPowerpointStoredShape)))
			MyBase.New(cachedShapes)
		End Sub

		#Region "Override Load And Paste Operations"

		''' <summary>
		''' Inserts <paramref name="cachedShape">item</paramref> in current <see cref="SlidesNavigation.Current">slide</see>
		''' </summary>
		''' <param name="cachedShape">item to insert</param>
		''' <returns>shape inserted within current <see cref="SlidesNavigation.Current">slide</see></returns>
		Protected Overrides Function InsertShape(cachedShape As ICache(Of IPowerpointStoredShape)) As List(Of Microsoft.Office.Interop.PowerPoint.Shape)
			' Tagging happens after the paste, on the shapes the paste returned.
			Dim result As List(Of Microsoft.Office.Interop.PowerPoint.Shape) = LoadShapeAndWrapPasteOperation(cachedShape, Function() PasteInSlides(False))
			TagShapes(cachedShape, result)

			Return result
		End Function

		''' <summary>
		''' Inserts <paramref name="cachedShape">item</paramref> in <see cref="SlidesNavigation.CurrentMaster">current master</see>
		''' </summary>
		''' <param name="cachedShape">shape to insert</param>
		Protected Overrides Sub InsertIntoMaster(cachedShape As ICache(Of IPowerpointStoredShape))
			' The shape passed to PasteToMaster is the cached item, not the copied storage shape.
			Dim result As List(Of Microsoft.Office.Interop.PowerPoint.Shape) = LoadShapeAndWrapPasteOperation(cachedShape, Function() PasteToMaster(cachedShape))
			TagShapes(cachedShape, result)
		End Sub

		''' <summary>
		''' Load [<paramref name="cachedShape"/>] into [<see cref="CachedStoragePresentationWrapper.Presentation"/>]
		''' and then [Copy + execute <paramref name="pasteFunction"/>] within clipboard wrapper, so as not to pollute user's clipboard 
		''' </summary>
		''' <param name="cachedShape"><see cref="ICache(Of IStoredItem)">Cached shape</see> to load</param>
		''' <param name="pasteFunction">Paste function to execute, used to insert <paramref name="cachedShape">cached shape</paramref></param>
		''' <returns>Paste result</returns>
		Protected Overrides Function LoadShapeAndWrapPasteOperation(Of T)(cachedShape As ICache(Of IPowerpointStoredShape), pasteFunction As Func(Of T)) As T
			' Copy is made within shape's own presentation to prevent shape to be converted to an image because it comes from a different deck
			' (in such a case, the Paste function of PowerPoint automatically converts the shape into an image)
			' 
			' To keep user's clipboard, the copying is wrapped in the ClipboardWrapper class, which keeps current clipboard, and set it again upon completion
			Using cachedStoragePresentationWrapper As CachedStoragePresentationWrapper = CachedStoragePresentationWrapper.Build(cachedShape.CachedStorageUnit.LocalFolder)
				' The storage presentation is opened lazily here and closed when the Using block
				' ends. Copy and paste must both complete inside this block.
				Dim slide As Microsoft.Office.Interop.PowerPoint.Slide = cachedShape.StoredItem.GetSlide(cachedStoragePresentationWrapper.Presentation)
				Dim cachedShapeInStorage As Microsoft.Office.Interop.PowerPoint.Shape = cachedShape.StoredItem.GetShape(slide)

				' Copy and paste run inside one wrapped call so the user's clipboard is restored
				' only after the paste.
				Return ClipboardAPI.ClipboardWrapper.CopyPasteFunction(Function()
																			Dim doIt As Func(Of T) = pasteFunction
																			' Copy shape before being able to paste it
																			'  -> Pasting must occur just after copying, otherwise the clipboard content may be replaced by another program
																			cachedShapeInStorage.Copy()
																			Return doIt()
																		End Function)
			End Using
		End Function

		#End Region

	End Class

	''' <summary>
	''' Class representing a connection to a [cached presentation], in order to perform operations on it
	''' </summary>
	Friend Class CachedStoragePresentationWrapper
		Implements IDisposable

		''' <summary>
		''' This is a search pattern for GetFiles, not a bare extension.
		''' </summary>
		Private Const Extension As String = "*.pptx"

		Private _path As String
		Private _presentation As Microsoft.Office.Interop.PowerPoint.Presentation

		Friend ReadOnly Property Presentation As Microsoft.Office.Interop.PowerPoint.Presentation
			Get
				' Opened on first access. Dispose reads this property, so disposing a wrapper that
				' was never used opens the file just to close it.
				If _presentation Is Nothing Then
					_presentation = Open()
				End If

				Return _presentation
			End Get
		End Property

		''' <summary>
		''' Private, so instances come only from Build, which sets _path.
		''' </summary>
		Private Sub New()
		End Sub

		''' <summary>
		''' Build a new <see cref="CachedStoragePresentationWrapper"/> based on [<see cref="ICachedItem.CachedStorageUnit">storage unit</see>] [<see cref="CachedStorageUnit.LocalFolder">directory</see>]
		''' </summary>
		''' <param name="storageFolder">Path of the [<see cref="ICachedItem.CachedStorageUnit">storage unit</see>] [<see cref="CachedStorageUnit.LocalFolder">directory</see>]</param>
		''' <returns>A new <see cref="CachedStoragePresentationWrapper"/></returns>
		Public Shared Function Build(storageFolder As IO.DirectoryInfo) As CachedStoragePresentationWrapper
			Dim cachedStorageUnitManager As New CachedStoragePresentationWrapper
			' Single throws unless the storage folder holds exactly one matching presentation.
			cachedStorageUnitManager._path = storageFolder.GetFiles(Extension).Single().FullName

			Return cachedStorageUnitManager
		End Function

		''' <summary>
		''' Open the presentation associated to this instance as a new maximised <see cref="PowerPoint.Presentation"/>
		''' </summary>
		''' <param name="withWindow">Should the presentation be view inside a new <see cref="PowerPoint.DocumentWindow"/></param>
		Public Function OpenAsNew(withWindow As Boolean) As Microsoft.Office.Interop.PowerPoint.Presentation
			' Arguments are ReadOnly false and Untitled true. The file opens as a new untitled
			' presentation, so saving it does not write to the cached file.
			Return Engine.PowerPoint.Application.Presentations.Open(_path, Microsoft.Office.Core.MsoTriState.msoFalse, Microsoft.Office.Core.MsoTriState.msoTrue, withWindow.ToMsoTriState())
		End Function

		Friend Sub Dispose() Implements IDisposable.Dispose
			Close(Presentation)
		End Sub

		Private Shared Sub Close(storagePres As Microsoft.Office.Interop.PowerPoint.Presentation)
			If storagePres IsNot Nothing Then
				storagePres.CloseWithoutSaving()
			End If
		End Sub

		Private Function Open() As Microsoft.Office.Interop.PowerPoint.Presentation
			' Opened read-only and without a window, so the cached file is not changed and the
			' user does not see it.
			Return Engine.PowerPoint.Application.Presentations.Open(_path, Microsoft.Office.Core.MsoTriState.msoTrue, Microsoft.Office.Core.MsoTriState.msoFalse, Microsoft.Office.Core.MsoTriState.msoFalse)
		End Function

	End Class
End Namespace
