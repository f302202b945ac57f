' Sorts a flat list of stored library items into one typed array per item kind and serializes
' those arrays with Newtonsoft.Json under fixed property names. The list constructor filters the
' input by interface, and the parameterless constructor starts every array empty. Items then
' flattens the arrays back into one list, expanding each container kind into its SubItems. An item
' that implements several of the interfaces lands in each matching array.
Imports Newtonsoft.Json
Imports LorviLin.Engine.LibraryV2.Storage.Excel.Sheet
Imports LorviLin.Engine.LibraryV2.Storage.JsonFile
Imports LorviLin.Engine.LibraryV2.Storage.PowerPoint.Slide
Imports LorviLin.Engine.LibraryV2.Storage.PowerPoint.DynamicTemplate
Imports LorviLin.Engine.LibraryV2.Storage.Word.Document
Imports System.Reflection
Imports LorviLin.Engine.LibraryV2.Storage.Shape
Imports LorviLin.Engine.LibraryV2.Storage.PowerPoint.SlideDeck
Imports LorviLin.Engine.LibraryV2.Storage.Excel.SheetDeck
Imports LorviLin.Engine.LibraryV2.Storage.Excel.Workbook
Imports LorviLin.Engine.LibraryV2.Storage.PowerPoint.Shape

Namespace LibraryV2.Storage.StoredContent
<Obfuscation(Feature:="default", Exclude:=True)>
Friend Class StoredContent
	Implements IStoredContent

	''' <summary>
	''' Each array is filtered by interface, so an object implementing both IPowerpointStoredShape
	''' and IStoredShape appears in both PowerpointShapes and Shapes.
	''' </summary>
	Public Sub New(storedItems As List(Of IStoredItem))
		PowerpointShapes = storedItems.OfType(Of IPowerpointStoredShape)().ToArray()
		Shapes = storedItems.OfType(Of IStoredShape)().ToArray()
		SuggestionSlideDecks = storedItems.OfType(Of IStoredSuggestionSlideDeck)().ToArray()
		' Suggestion decks are removed before filtering so they are not also counted as ordinary
		' slide decks. Except returns distinct elements, so a repeated deck appears once here but
		' may appear more than once in the other arrays.
		SlideDecks = storedItems.Except(SuggestionSlideDecks).OfType(Of IStoredSlideDeck)().ToArray()
		Workbooks = storedItems.OfType(Of IStoredWorkbook)().ToArray()
		SheetDecks = storedItems.OfType(Of IStoredSheetDeck)().ToArray()
		Documents = storedItems.OfType(Of IStoredDocument)().ToArray()
		Ranges = storedItems.OfType(Of IStoredRange)().ToArray()
		DynamicTemplates = storedItems.OfType(Of IStoredDynamicTemplate)().ToArray()
		JsonFiles = storedItems.OfType(Of IStoredJsonFile)().ToArray()
		' The editor is taken from the current OS account when content is built from items. The
		' parameterless constructor leaves it Nothing.
		LastEditor = Environment.UserName
	End Sub

	''' <summary>
	''' Every array starts empty rather than Nothing, so Items can run on an instance whose
	''' collections were never set.
	''' </summary>
	Public Sub New()
		PowerpointShapes = {}
		Shapes = {}
		SlideDecks = {}
		Workbooks = {}
		SheetDecks = {}
		Documents = {}
		Ranges = {}
		DynamicTemplates = {}
		JsonFiles = {}
		SuggestionSlideDecks = {}
	End Sub

	''' <summary>
	''' Excluded from JSON because it is derived from the typed arrays. Each read builds a new list,
	''' so adding to the result does not change this object.
	''' </summary>
	<JsonIgnore>
	Public ReadOnly Property Items As IList(Of IStoredItem) Implements IStoredContent.Items
		Get
			Dim itemsList = New List(Of IStoredItem)
			itemsList.AddRange(PowerpointShapes)
			itemsList.AddRange(Shapes)
			' Slide decks, workbooks, sheet decks, dynamic templates and suggestion decks
			' contribute their SubItems, not the containers themselves. Shapes, documents, ranges
			' and JSON files are added directly.
			itemsList.AddRange(SlideDecks.SelectMany(Function(sd) sd.SubItems))
			itemsList.AddRange(Workbooks.SelectMany(Function(sd) sd.SubItems))
			itemsList.AddRange(SheetDecks.SelectMany(Function(sd) sd.SubItems))
			itemsList.AddRange(Documents)
			itemsList.AddRange(Ranges)
			itemsList.AddRange(DynamicTemplates.SelectMany(Function(sd) sd.SubItems))
			itemsList.AddRange(JsonFiles)
			itemsList.AddRange(SuggestionSlideDecks.SelectMany(Function(sd) sd.SubItems))

			Return itemsList
		End Get
	End Property

	''' <summary>
	''' The JSON name "Shapes" maps to PowerpointShapes, while the general shapes are written as
	''' "CommonShapes".
	''' </summary>
	<JsonProperty("Shapes")>
	Public Property PowerpointShapes As IPowerpointStoredShape() Implements IStoredContent.PowerpointShapes

	<JsonProperty("CommonShapes")>
	Public Property Shapes As IStoredShape() Implements IStoredContent.Shapes

	<JsonProperty("SlideDecks")>
	Public Property SlideDecks As IStoredSlideDeck() Implements IStoredContent.SlideDecks

	<JsonProperty("DynamicTemplates")>
	Public Property DynamicTemplates As IStoredDynamicTemplate() Implements IStoredContent.DynamicTemplates

	<JsonProperty("JsonFiles")>
	Public Property JsonFiles As IStoredJsonFile() Implements IStoredContent.JsonFiles

	<JsonProperty("Workbooks")>
	Public Property Workbooks As IStoredWorkbook() Implements IStoredContent.Workbooks

	<JsonProperty("SheetDecks")>
	Public Property SheetDecks As IStoredSheetDeck() Implements IStoredContent.SheetDecks

	<JsonProperty("Documents")>
	Public Property Documents As IStoredDocument() Implements IStoredContent.Documents

	<JsonProperty("Ranges")>
	Public Property Ranges As IStoredRange() Implements IStoredContent.Ranges

	<JsonProperty("SuggestionSlideDecks")>
	Public Property SuggestionSlideDecks As IStoredSuggestionSlideDeck() Implements IStoredContent.SuggestionSlideDecks

	<JsonProperty("LastEditor")>
	Public Property LastEditor As String Implements IStoredContent.LastEditor

End Class
End Namespace
