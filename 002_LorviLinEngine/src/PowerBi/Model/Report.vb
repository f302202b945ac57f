' Plain report record. SpecialWorkspaceWithUrl.FilterReports compares IsOwnedByMe.
Namespace PowerBi.Model

	Friend Class Report
		Public Property DatasetId() As String
		Public Property Id() As String
		Public Property Name() As String
		Public Property EmbedUrl() As String
		Public Property IsOwnedByMe() As Boolean

	End Class

End Namespace
