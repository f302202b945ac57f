' Content source that runs an asynchronous preparation step.
Namespace LibraryV2.ContentSources
	Public Interface IPreparable
		Function PrepareAsync() As Task
	End Interface
End Namespace
