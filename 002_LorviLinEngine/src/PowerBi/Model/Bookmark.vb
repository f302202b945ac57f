' Data contract holding one untyped exploration state value for serialization.
Imports System.Runtime.Serialization


Namespace PowerBi.Model

    <DataContract>
	Public Class Bookmark

		<DataMember>
        Public Property ExplorationState() As Object

	End Class
End Namespace
