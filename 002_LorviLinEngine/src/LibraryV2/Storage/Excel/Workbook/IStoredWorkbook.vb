Imports LorviLin.Common.Attributes
Imports LorviLin.Engine.LibraryV2.Storage.Excel.Sheet
Imports LorviLin.Engine.LibraryV2.Storage.StoredContent

Namespace LibraryV2.Storage.Excel.Workbook

    ''' <summary>
    ''' A whole workbook stored in the library; its sheets carry the text and thumbnails.
    ''' </summary>
    <SerializedIn("StoredContentDeserializer", Method.Json, "Library cache")>
    Public Interface IStoredWorkbook
        Inherits IStoredItemDeck(Of IStoredSheet)

    End Interface

End Namespace
