' Groups stored items into one settable array per kind: PowerPoint shapes, generic shapes, slide
' decks, workbooks, sheet decks, Word documents and ranges, dynamic templates, JSON files and
' suggestion slide decks, plus the last editor's name.
Imports LorviLin.Engine.LibraryV2.Storage.Excel.SheetDeck
Imports LorviLin.Engine.LibraryV2.Storage.Excel.Workbook
Imports LorviLin.Engine.LibraryV2.Storage.JsonFile
Imports LorviLin.Engine.LibraryV2.Storage.PowerPoint.DynamicTemplate
Imports LorviLin.Engine.LibraryV2.Storage.PowerPoint.Shape
Imports LorviLin.Engine.LibraryV2.Storage.PowerPoint.Slide
Imports LorviLin.Engine.LibraryV2.Storage.PowerPoint.SlideDeck
Imports LorviLin.Engine.LibraryV2.Storage.Shape
Imports LorviLin.Engine.LibraryV2.Storage.Word.Document

Namespace LibraryV2.Storage.StoredContent

    ''' <summary>
    ''' Represents all the library content of a storage unit
    ''' </summary>
    Public Interface IStoredContent

        ''' <summary>
        ''' Read-only and typed to the IStoredItem base, so code can go over items of any kind
        ''' without switching between the per-kind arrays.
        ''' </summary>
        ReadOnly Property Items As IList(Of IStoredItem)

        Property PowerpointShapes As IPowerpointStoredShape()
        Property Shapes As IStoredShape()

        Property SlideDecks As IStoredSlideDeck()
        Property Workbooks As IStoredWorkbook()
        Property SheetDecks As IStoredSheetDeck()
        Property Documents As IStoredDocument()
        Property Ranges As IStoredRange()
        Property DynamicTemplates As IStoredDynamicTemplate()
        Property JsonFiles As IStoredJsonFile()

        Property SuggestionSlideDecks As IStoredSuggestionSlideDeck()

        Property LastEditor As String

    End Interface

End Namespace
