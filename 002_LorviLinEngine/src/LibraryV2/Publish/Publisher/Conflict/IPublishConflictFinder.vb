' Publish conflict checks: detect one, throw when present, or report whether overriding is
' unnecessary or user-authorized.
Namespace LibraryV2.Publish.Publisher.Conflict
	Public Interface IPublishConflictFinder
		Sub ThrowIfPublishConflictExists()
		Function IsOverrideUnNecessaryOrAuthorizedByUser() As Boolean
		Function PublishConflictExists() As Boolean
	End Interface
End Namespace
