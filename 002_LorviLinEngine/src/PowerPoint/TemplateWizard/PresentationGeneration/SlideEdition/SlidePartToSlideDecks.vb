' Maps a slide part to the cached library slide decks set up for it. It uses two lookups passed in
' at construction: part id to a list of deck ids, and deck id to a cache. Missing entries are
' logged as errors and are not thrown, so callers get an empty or shortened list.
Imports PptApp = Microsoft.Office.Interop.PowerPoint.Application
Imports LorviLin.Engine.LibraryV2.Storage.PowerPoint.SlideDeck
Imports LorviLin.Common.Extensions
Imports LorviLin.Common.Logging
Imports LorviLin.Engine.LibraryV2.Storage.LocalCache

Namespace PowerPoint.TemplateWizard.PresentationGeneration.SlideEdition
	Public Class SlidePartToSlideDecks : Implements ISlidePartToSlideDecks

		Private ReadOnly _slidePartIdToSlideDeckIds As Dictionary(Of String, List(Of String))
		Private ReadOnly _slideDecksById As Dictionary(Of String, ICache(Of IStoredSlideDeck))

		Public Sub New(slidePartIdToSlideDeckIds As Dictionary(Of String, List(Of String)), slideDecksById As Dictionary(Of String, ICache(Of IStoredSlideDeck)))
			_slidePartIdToSlideDeckIds = slidePartIdToSlideDeckIds
			_slideDecksById = slideDecksById
		End Sub

		Public Function GetSlideDecks(slidePart As SlidePart) As List(Of ICache(Of IStoredSlideDeck)) Implements ISlidePartToSlideDecks.GetSlideDecks
			' A part id that is absent and a part id with an empty list are handled the same way:
			' an error is logged and an empty list is returned.
			Dim slideDeckIds = _slidePartIdToSlideDeckIds.GetValueOrDefault(slidePart.Id, Nothing)
			If slideDeckIds Is Nothing OrElse Not slideDeckIds.Any() Then
				Log.Error($"Template Wizard: no corresponding slide deck found for slide part {slidePart.Id}")
				Return New List(Of ICache(Of IStoredSlideDeck))
			End If

			' The deck id order is kept and unknown ids are dropped. For ids [a, b, c] where b is
			' not in the library, the result holds the caches for a and c.
			Return slideDeckIds.
				Select(Function(slideDeckId) GetSlideDeck(slideDeckId)).
				Where(Function(sd) sd IsNot Nothing).
				ToList()
		End Function

		''' <summary>
		''' Gives Nothing on a miss, which the Where filter in GetSlideDecks then removes.
		''' </summary>
		Private Function GetSlideDeck(slideDeckId As String) As ICache(Of IStoredSlideDeck)
			Dim slideDeck As ICache(Of IStoredSlideDeck) = Nothing
			If Not _slideDecksById.TryGetValue(slideDeckId, slideDeck) Then
				Log.Error($"Template Wizard: no slide deck in the library with id {slideDeckId}")
				Return Nothing
			Else
				Return slideDeck
			End If
		End Function

	End Class
End Namespace
