Imports LorviLin.Common.Attributes

Namespace LibraryV2.Storage.StoredContent

    ''' <summary>
    ''' A stored item made of sub items (slides of a deck, sheets of a workbook). Out makes T
    ''' covariant, so a deck of slides can be read as an IStoredItemDeck(Of IStoredItem).
    ''' </summary>
    <SerializedIn("StoredContentDeserializer", Method.Json, "Library cache")>
    Public Interface IStoredItemDeck(Of Out T As IStoredItem)
        Inherits IStoredItem

        ReadOnly Property SubItems As T()

    End Interface

End Namespace
