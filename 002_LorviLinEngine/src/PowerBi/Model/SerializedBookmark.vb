' Data contract wrapping a single state string. ConfigurationConstructor.State holds one.
Imports System.Runtime.Serialization

Namespace PowerBi.Model

	<DataContract>
	Public Class SerializedBookmark

		<DataMember>
		Public Property State() As String

	End Class

End Namespace
