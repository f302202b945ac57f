' Plain record holding an Id and a Name, with no serialization attributes.
Namespace PowerBi.Model

	Friend Class Workspace
		Public Property Id() As String
		Public Property Name() As String

	End Class

End Namespace
