Imports LorviLin.Common.Attributes
Imports LorviLin.Engine.LibraryV2.Storage.PowerPoint.Slide

Namespace LibraryV2.Storage.PowerPoint.SlideDeck
    ''' <summary>
    ''' A slide deck proposed to replace a stored deck, the suggestion's target, with the message
    ''' its author left for the library administrators.
    ''' </summary>
    <Serializable()>
    <SerializedIn("StoredContentDeserializer", Method.Factory, "Library cache")>
    Public Class StoredSuggestionSlideDeck
        Inherits StoredSlideDeck
        Implements IStoredSuggestionSlideDeck

        Public Sub New()
        End Sub

        ''' <summary>
        ''' Takes the slides, section, identity and tags of the given deck.
        ''' </summary>
        Public Sub New(deck As IStoredSlideDeck, suggestionTargetId As String, suggestionMessage As String)
            MyBase.New(deck.SubItems.ToList, deck.SectionID, deck.Id, deck.Name, deck.LastEditor, deck.LastModificationDate, deck.Tags, deck.NotifyWhenOutdated)
            Me.SuggestionTargetId = suggestionTargetId
            Me.SuggestionMessage = suggestionMessage
        End Sub

        Public Property SuggestionTargetId As String Implements IStoredSuggestionSlideDeck.SuggestionTargetId
        Public Property SuggestionMessage As String Implements IStoredSuggestionSlideDeck.SuggestionMessage
    End Class
End Namespace
