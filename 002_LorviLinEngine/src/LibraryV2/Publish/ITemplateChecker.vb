Namespace LibraryV2.Publish
    Public Interface ITemplateChecker
		''' <summary>
		''' A Sub, so a presentation that isn't an LorviLin template can only be reported by
		''' throwing.
		''' </summary>
		Sub ThrowIfActivePresentationNotLorviLinTemplate()
		Sub ThrowIfPresentationNotLorviLinTemplate(ByVal presentation As Microsoft.Office.Interop.PowerPoint.Presentation)
	End Interface
End Namespace
