' Produces thumbnail bytes for a list of slides, or one slide's source thumbnail or Nothing.
Namespace LibraryV2.Publish.PowerPointPublisher.SlideDeck
	Public Interface IThumbnailProvider
		Function CreateThumbnails(slideList As List(Of Microsoft.Office.Interop.PowerPoint.Slide)) As List(Of Byte())
		Function GetSourceThumbnailOrNothing(slide As Microsoft.Office.Interop.PowerPoint.Slide) As Byte()
	End Interface
End Namespace
