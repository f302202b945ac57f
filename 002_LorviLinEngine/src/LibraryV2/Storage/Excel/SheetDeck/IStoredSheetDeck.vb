Imports LorviLin.Common.Attributes
Imports LorviLin.Engine.LibraryV2.Storage.Excel.Sheet
Imports LorviLin.Engine.LibraryV2.Storage.StoredContent

Namespace LibraryV2.Storage.Excel.SheetDeck

    ''' <summary>
    ''' Sheets of a workbook published together and inserted together.
    ''' </summary>
    <SerializedIn("StoredContentDeserializer", Method.Json, "Library cache")>
    Public Interface IStoredSheetDeck
        Inherits IStoredItemDeck(Of IStoredSheet)

    End Interface

End Namespace
