' Editable text field state: current value, editing flag and whether the value changed.
Namespace LibraryV2.Publish.PowerPointPublisher.SlideDeck.ViewModels
	Public Interface IFieldWithWarningViewModel
		Property CurrentValue() As String
		Property IsEditingField As Boolean
		Readonly Property HasValueChanged As Boolean

	End Interface
End Namespace
