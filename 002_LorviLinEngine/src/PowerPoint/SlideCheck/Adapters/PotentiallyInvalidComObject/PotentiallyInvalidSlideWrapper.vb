' Holds a slide fixed at construction and, on each read of Slide, probes its Application property
' on the main thread, so a dead reference throws LorvilinInvalidComObjectException.
Imports Microsoft.Office.Interop.PowerPoint

Namespace PowerPoint.SlideCheck.Adapters.PotentiallyInvalidComObject
	Friend Class PotentiallyInvalidSlideWrapper
		Inherits OfficeDispatcher

		Private ReadOnly _slide As Slide

		Protected ReadOnly Property Slide As Slide
			Get
				EnsureComObjectIsStillValid(Sub()
												Dim app As Application = _slide.Application
											End Sub)
				Return _slide
			End Get
		End Property

		Protected Sub New(slide As Slide)
			_slide = slide
		End Sub
	End Class
End Namespace
