' Registers with a content source view model and maps exceptions to error messages.
Namespace LibraryV2.UI.Pane.ViewModels.ContentSources
	Public Interface ISpecificViewModel
		Sub Register(contentSourceViewModel As ContentSourceViewModel)
		Function GetErrorMessage(exception As Exception) As String
	End Interface
End Namespace
