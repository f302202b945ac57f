' Manages library tags on PowerPoint slides: tags inserted slide ranges from a stored slide deck
' and its distant path, clears one slide's library tags, and reads back a slide's linked library
' information.
Imports Microsoft.Office.Interop
Imports LorviLin.Engine.LibraryV2.Storage.PowerPoint.SlideDeck

Namespace LibraryV2.Insert.Slides
	Public Interface ISlideTagger
		Sub ManageTagsInInsertedSlides(slideRange As Microsoft.Office.Interop.PowerPoint.SlideRange, storedSlideDeck As IStoredSlideDeck, distantPath As String)
		Sub TagSlides(slideRange As Microsoft.Office.Interop.PowerPoint.SlideRange, storedSlideDeck As IStoredSlideDeck, distantPath As String)
		Sub ClearLibraryTags(slide As Microsoft.Office.Interop.PowerPoint.Slide)
		Function GetLinkedSlideInformation(slide As Microsoft.Office.Interop.PowerPoint.Slide) As LibrarySlideInfo
	End Interface
End Namespace
